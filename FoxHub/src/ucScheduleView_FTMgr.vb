Imports DraroRa
Imports FOXSession
Imports System.ComponentModel
Imports ValleMex
Imports System.Threading

''' <summary>
''' User control that shows the schedule view. A fixed-width calendar sits on the left, and a grid
''' of the selected day's schedule occurrences sits on the right, under a custom-painted header
''' band. The session supplies the schedule collection, the jobs and the language strings. The
''' calendar's selected date decides which rows appear. A scheduler thread timer refreshes the
''' countdown texts periodically.
''' </summary>
Public Class ucScheduleView_FTMgr
#Region "Constants"
    ''' <summary>
    ''' Height in pixels of the painted header band. The same value is the grid's HeaderHeight, the
    ''' side of the square add-button hotspot (41 x 41), and the limit MouseDown uses to decide that
    ''' a click landed in the header.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 41
    Private Const mintHEADERICONLEFT As Integer = 12
    Private Const mintHEADERICONBUFFER As Integer = 8
    ''' <summary>
    ''' Max and min are both 456, so the Resize clamp always produces 456. For a client width of
    ''' 1200, Min(600, 456) = 456 and Max(456, 456) = 456. For a width of 600, Min(300, 456) = 300,
    ''' then Max(300, 456) = 456. The calendar panel therefore never shrinks or grows.
    ''' </summary>
    Private Const mintCALENDARVIEW_MAX_WIDTH As Integer = 456
    Private Const mintCALENDARVIEW_MIN_WIDTH As Integer = 456
    ''' <summary>
    ''' Fixed calendar size. Resize centres it horizontally inside the 456-pixel panel: (456 - 374)
    ''' / 2 = 41 pixels from the left.
    ''' </summary>
    Private Const mintCALENDAR_WIDTH As Integer = 374
    Private Const mintCALENDAR_HEIGHT As Integer = 498
    Private Const mintCOLUMN_WIDTH_ID As Integer = 75
    Private Const mintCOLUMN_WIDTH_TIME As Integer = 115
    ''' <summary>
    ''' Minimum width of the name column. ResetGrid widens it to the measured longest schedule name
    ''' when that is larger.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_NAME As Integer = 300
    Private Const mintCOLUMN_WIDTH_TYPE As Integer = 100
    Private Const mintCOLUMN_WIDTH_SOURCE As Integer = 60
    Private Const mintCOLUMN_WIDTH_BOTS As Integer = 100
    Private Const mintCOLUMN_WIDTH_COUNTDOWN As Integer = 300
    ''' <summary>
    ''' Column keys are stored as each column's Tag. ApplyLang matches on Tag.ToString, and
    ''' RefreshView finds every column through ColumnNoByColumnKey. Column numbers shift by one
    ''' depending on whether the optional ID column exists, so cells are never addressed by fixed
    ''' numbers.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_ID As String = "COLUMN_SCHEDULEITEM_ID"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_TIME As String = "COLUMN_SCHEDULEITEM_TIME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_NAME As String = "COLUMN_SCHEDULEITEM_NAME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_TYPE As String = "COLUMN_SCHEDULEITEM_TYPE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_SOURCE As String = "COLUMN_SCHEDULEITEM_SOURCE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_BOTS As String = "COLUMN_SCHEDULEITEM_BOTS"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_COUNTDOWN As String = "COLUMN_SCHEDULEITEM_COUNTDOWN"
    ''' <summary>
    ''' Image-list key for the header icon, used whenever no custom icon is in effect. If the key is
    ''' absent from the image list, no icon is drawn and the header text starts at the left margin
    ''' of 12.
    ''' </summary>
    Private Const mstrDEFAULTSCHEDULEICON As String = "SCHEDULE_LIGHT"
    Private Const mstrADDBUTTON_NAME As String = "ADD_BUTTON"
#End Region
#Region "Private Variables"
    ''' <summary>
    ''' Raises DiagToolsModeChanged, which is handled at the end of the class. It is assigned either
    ''' through the Diag property or directly by the Session setter, and whichever runs last wins.
    ''' </summary>
    Private WithEvents mobjDiag As FOXDiag.CDiag = Nothing
    ''' <summary>
    ''' Raises ThemeChanged, which re-runs ApplyTheme. While it is Nothing, OnPaint falls back to
    ''' BackColor and a fixed header colour, and expired rows are not greyed.
    ''' </summary>
    Private WithEvents mobjTheme As FOXThemes.CTheme = Nothing
    ''' <summary>
    ''' One image list shared by the header painting, the grid and the calendar. OnPaint looks up
    ''' both the header icon key and "ADD_LIGHT" in it.
    ''' </summary>
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' Root object of the view. The Session setter copies its language engine, diag, config, bots,
    ''' queue items, schedule items, scheduler thread and service client into the fields below.
    ''' </summary>
    Private WithEvents mobjSession As FOXSession.CMgrSession = Nothing
    Private mobjMgrConfig As FOXSession.CMgrConfig = Nothing
    Private WithEvents mobjServiceClient As CServiceClient = Nothing
    Private WithEvents mobjBots As CBots = Nothing
    Private mobjQueueItems As CQueueItems = Nothing
    ''' <summary>
    ''' In-memory schedule collection keyed by ScheduleID. RefreshView rebuilds every row from its
    ''' Values. Add, edit and delete update the database through mobjMgrConfig and keep this
    ''' collection in step with it.
    ''' </summary>
    Private WithEvents mobjScheduleItems As CScheduleItems = Nothing
    ''' <summary>
    ''' Its TimerElapsed event drives the periodic RefreshView that keeps the countdown column
    ''' current.
    ''' </summary>
    Private WithEvents mobjSchedulerThread As CScheduleThread = Nothing
    ''' <summary>
    ''' Single brush reused for every fill and text draw in OnPaint. Its colour is reassigned before
    ''' each use, so no paint step depends on the colour left by an earlier step.
    ''' </summary>
    Private mobjBrush As New SolidBrush(Color.White)
    ''' <summary>
    ''' Set only by OnPaint while the add button is shown, so it stays an empty rectangle until the
    ''' first such paint. MouseDown and MouseMove hit-test against it.
    ''' </summary>
    Private mrectAddButtonHotspot As New Rectangle
    Private mobjStringFormat_HeaderText As StringFormat = Nothing
    ''' <summary>
    ''' True while the pointer is over the add-button hotspot. OnPaint fills the hotspot with the
    ''' theme highlight colour only in this state.
    ''' </summary>
    Private mblnAddButtonHovered As Boolean = False
    Private mblnShowAddButton As Boolean = False
    Private mblnDrawHeader As Boolean = False
    ''' <summary>
    ''' RefreshView returns immediately unless this equals Schedules. Since it starts as Jobs, the
    ''' grid stays empty until the host sets CurrentMgrView to Schedules and triggers a refresh.
    ''' </summary>
    Private mvenmCurrentView As FOXEnum.genmMgrView = FOXEnum.genmMgrView.Jobs
    Private mblnShowFutureFeatures As Boolean = False
    Private mvenmExperienceLevel As FOXEnum.genmExperienceLevel = FOXEnum.genmExperienceLevel.NotDefined
    ''' <summary>
    ''' Last diagnostic-tools mode acted on. The Diag setter and Handled_DiagnosticModeChanged
    ''' compare against it, so the grid is rebuilt only when the mode actually changes.
    ''' </summary>
    Private mvenmDiagnosticToolsMode As FOXEnum.genmDiagToolsMode = FOXEnum.genmDiagToolsMode.Disabled
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False
    ''' <summary>
    ''' Controls both whether ResetGrid adds the ID column and whether RefreshView fills ID cells.
    ''' Handled_DiagnosticModeChanged sets it to True for every mode except Disabled.
    ''' </summary>
    Private mblnShowId As Boolean = False
    Private mblnUseCustomIcon As Boolean = False
    Private mblnIconIsThemed As Boolean = False
    Private mblnMouseDown As Boolean = False
    Private mblnRightClick As Boolean = False
    Private mstrCustomHeaderIcon As String = String.Empty
    Private mstrCustomHeaderText As String = String.Empty
    Private mblnUseCustomMessage As Boolean = False
    ''' <summary>
    ''' When True, the mouse handlers ignore input and OnPaint draws the theme's blackout colour
    ''' over the whole control as its last step.
    ''' </summary>
    Private mblnBlackedOut As Boolean = False
    ''' <summary>
    ''' OnPaint exits before drawing anything while this is False.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    ''' <summary>
    ''' Rebuilt from scratch on each paint while AddCustomButtons is True, so it does not accumulate
    ''' entries across repaints.
    ''' </summary>
    Private mlstbuttonHotSpots As New List(Of Rectangle)
    Private mblnAddCustomButton As Boolean = False
    Private mstrActiveButton_Name As String = String.Empty
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    Private mrectActiveButton_HotSpot As New Rectangle
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        ' Any error in the setup below is logged, and execution resumes at the next statement, so
        ' one failing setting does not skip the rest.
        On Error GoTo Err_Handler
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True

        With pnlCalendar
            .TabStop = False
            .Top = 0
            .Left = 0
            .Enabled = True
            .Visible = True
        End With
        With ccCalendar1
            ' Placeholder caption. ApplyLang replaces it with the localized "CALENDAR_TODAY"
            ' string once a session with a language engine is available.
            .Today = "Today"
            ' mobjTheme is still Nothing at construction. The Theme property later pushes the real
            ' theme to the calendar and the grid.
            .Theme = mobjTheme
            .Enabled = True
            .Visible = True
        End With
        With pnlScheduleDivider
            .Width = 2
            .Top = 0
            .Enabled = True
            .Visible = True
        End With
        With grdScheduledItems
            .BorderThickness = 0
            ' Matching the grid header height to the painted header band lines the grid's column
            ' headers up with the band across the control.
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = True
            .TabStop = False
            .ShowGridlines = True
            .NoRowsToDisplayText = "No items."
            .VerticalScrollbarOrientation = ccScrollbar.menmScrollbarMode.Float
            .GridMode = ucGrid.menmGridMode.Relational
            .EnableIcons(True, True)
        End With

        ' LineLimit draws only whole lines inside the layout rectangle, and EllipsisCharacter
        ' trims text that does not fit. This keeps long header text from spilling below the
        ' 41-pixel band.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        ' Turning off the jump to Err_Handler before leaving means nothing on the way out can
        ' re-enter the handler. The same pattern closes most members in this class.
        On Error Resume Next
        Exit Sub

' Logs the error through MyPrintErr. Resume Next then continues with the statement after the one
' that failed, so the constructor completes even after an error.
Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Raised on a right-click below the grid header. It carries the screen position, the fixed
    ''' Schedules view, the Active flag of a single selected item (True otherwise) and the number of
    ''' selected rows, so the host can build the matching menu.
    ''' </summary>
    Public Event ShowContextMenu(pntMouseLoc As Point, venmCurrentView As FOXEnum.genmMgrView, blnActive As Boolean, intSelectedCount As Integer)

    ''' <summary>
    '''     Gets/Sets a value indicating whether this instance has add custom buttons.
    ''' </summary>
    ''' <value><c>true</c> if this instance has add custom buttons; otherwise, <c>false</c>.</value>
    Public Property AddCustomButtons As Boolean
        Get
            Return mblnAddCustomButton
        End Get
        Set
            mblnAddCustomButton = Value
        End Set
    End Property

    ''' <summary>
    '''     Gets/sets whether the control should be disabled and BlackedOut
    ''' </summary>
    ''' <value>
    '''     <c>true</c> if blackedout; otherwise, <c>false</c>.
    ''' </value>
    Public Property Blackedout As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set
            mblnBlackedOut = Value
        End Set
    End Property

    ''' <summary>
    ''' Repaints only on an actual change. It does not call RefreshView, so the grid content is
    ''' updated only by the next refresh.
    ''' </summary>
    Public Property CurrentMgrView As FOXEnum.genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(ByVal value As FOXEnum.genmMgrView)
            If value <> mvenmCurrentView Then
                mvenmCurrentView = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property CustomIcon As String
        Get
            Return mstrCustomHeaderIcon
        End Get
        Set
            mstrCustomHeaderIcon = Value
        End Set
    End Property

    Public Property CustomText As String
        Get
            Return mstrCustomHeaderText
        End Get
        Set
            mstrCustomHeaderText = Value
        End Set
    End Property
    ''' <summary>
    ''' Shadows the base member. The diag is also handed to the calendar. If its current tools mode
    ''' differs from the cached one, Handled_DiagnosticModeChanged runs and rebuilds the grid with
    ''' or without the ID column.
    ''' </summary>
    Public Shadows Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            On Error GoTo Err_Handler
            mobjDiag = value
            ccCalendar1.Diag = mobjDiag
            If Not mobjDiag Is Nothing Then
                If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
            End If

Finally_Exit:
            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            GoTo Finally_Exit
        End Set
    End Property

    Public Property DrawHeader As Boolean
        Get
            Return mblnDrawHeader
        End Get
        Set(ByVal blnDraw As Boolean)
            mblnDrawHeader = blnDraw
        End Set
    End Property

    ''' <summary>
    ''' Ignores assignments equal to the current level. Otherwise it records the level, raises
    ''' mblnExperienceLevelChanged and repaints.
    ''' </summary>
    Public Property ExperienceLevel As FOXEnum.genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(value As FOXEnum.genmExperienceLevel)
            On Error GoTo Err_Handler
            If mvenmExperienceLevel = value Then Exit Property
            mvenmExperienceLevel = value
            mblnExperienceLevelChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner grid directly, so the host can read selections or change grid settings
    ''' without going through this control.
    ''' </summary>
    Public ReadOnly Property Grid() As ucGrid
        Get
            Return grdScheduledItems
        End Get
    End Property

    Public Property IconIsThemed As Boolean
        Get
            Return mblnIconIsThemed
        End Get
        Set
            mblnIconIsThemed = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the first paint, because OnPaint reads image keys from this list. It is
    ''' also handed to the grid and the calendar, so all three draw from the same images.
    ''' </summary>
    Public Property MainImageList As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(imagelist As ImageList)
            On Error GoTo Err_Handler
            mobjMainImageList = imagelist
            With grdScheduledItems
                .MainImageList = mobjMainImageList
            End With
            With ccCalendar1
                .MainImageList = mobjMainImageList
            End With

            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base member. Assigning Nothing only clears mobjSession and leaves the other
    ''' cached references as they were.
    ''' </summary>
    Public Shadows Property Session As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(ByVal value As CMgrSession)
            On Error GoTo Err_Handler
            'Set the mobjSession property
            mobjSession = value

            'Set all of our session refrences
            If Not mobjSession Is Nothing Then
                With mobjSession
                    grdScheduledItems.LanguageEngine = .LanguageEngine
                    ' The diag is assigned straight to the field here. Unlike the Diag setter,
                    ' this does not pass it to the calendar and does not compare its tools mode.
                    mobjDiag = .Diag
                    mobjMgrConfig = .MgrConfig
                    mobjBots = .Bots
                    mobjQueueItems = .QueueItems
                    mobjScheduleItems = .ScheduleItems
                    mobjSchedulerThread = .SchedulerThread
                    mobjServiceClient = .ServiceClient
                    ccCalendar1.Culture = .LanguageEngine.Culture
                End With

                'Reset grid columns
                ResetGrid()
            End If

            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    '''     Gets/Sets a value indicating whether this <see cref="ucScheduleView_FTMgr" /> should draw add button.
    ''' </summary>
    ''' <value><c>true</c> if draw add button; otherwise, <c>false</c>.</value>
    Public Property ShowAddButton As Boolean
        Get
            Return mblnShowAddButton
        End Get
        Set(ByVal blnDraw As Boolean)
            mblnShowAddButton = blnDraw
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ExperienceLevel: no-op when unchanged, otherwise set, flag the change and
    ''' repaint.
    ''' </summary>
    Public Property ShowFutureFeatures As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(ByVal value As Boolean)
            On Error GoTo Err_Handler
            If mblnShowFutureFeatures = value Then Exit Property
            mblnShowFutureFeatures = value
            mblnFutureFeatureChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            Resume Next
        End Set
    End Property

    'Just ties the theme to management variables
    Public WriteOnly Property Theme As FOXThemes.CTheme
        Set(value As FOXThemes.CTheme)
            On Error GoTo Err_Handler
            mobjTheme = value
            With grdScheduledItems
                .Theme = mobjTheme
            End With
            With ccCalendar1
                .Theme = mobjTheme
            End With
            ApplyTheme()

            On Error Resume Next
            Exit Property

Err_Handler:
            Dim intErr As Integer = Err.Number
            Dim strDescription As String = Err.Description
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    '''     Gets/Sets a value indicating whether this <see cref="ucScheduleView_FTMgr" /> should use the custom icon.
    ''' </summary>
    ''' <value><c>true</c> if use custom icon; otherwise, <c>false</c>.</value>
    Public Property UseCustomIcon As Boolean
        Get
            Return mblnUseCustomIcon
        End Get
        Set
            mblnUseCustomIcon = Value
        End Set
    End Property
    ''' <summary>
    ''' When False and a session exists, the header shows the localized view title. When True, or
    ''' when there is no session, CustomText is shown if not blank, and "Jobs" is shown if it is
    ''' blank.
    ''' </summary>
    Public Property UseCustomMessage As Boolean
        Get
            Return mblnUseCustomMessage
        End Get
        Set
            mblnUseCustomMessage = Value
        End Set
    End Property
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Only a left click inside the header band that also falls inside the add-button hotspot opens
    ''' the add dialog. Every other click on the control's own surface is ignored.
    ''' </summary>
    Private Sub ucScheduleView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        On Error GoTo Err_Handler
        If Not Me.Enabled Then Exit Sub
        If mblnBlackedOut Then Exit Sub

        'If we clicked in the top bar
        If e.Y < mintHEADER_HEIGHT Then
            If e.Button = MouseButtons.Left Then
                'We want to check if we clicked within one of the hot spots
                If mrectAddButtonHotspot.Contains(e.Location) Then DoCmd_AddScheduleItem()
            End If
        End If

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub

    Private Sub ucScheduleView_FTMgr_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        On Error GoTo Err_Handler
        If Not Me.Enabled Then Exit Sub
        If mblnBlackedOut Then Exit Sub

        'Unhover some buttons!
        mblnAddButtonHovered = False
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Works out whether the pointer is over the add button and sets the hand cursor only there. It
    ''' repaints only when the hover state flips, so ordinary mouse movement does not cause a
    ''' repaint on every event.
    ''' </summary>
    Private Sub ucScheduleView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove

        Dim blnAddButtonHovered As Boolean = False
        Dim blnHoverChange As Boolean = False
        Dim blnHandCursor As Boolean = False

        On Error GoTo Err_Handler
        If Not Me.Enabled Then Exit Sub
        If mblnBlackedOut Then Exit Sub

        'we first test whether the mouse hovered on the add control button
        If mblnShowAddButton Then
            ' Comparing with Nothing means comparing with an all-zero Rectangle, which is the
            ' state before OnPaint has placed the hotspot.
            If mrectAddButtonHotspot <> Nothing Then
                If mrectAddButtonHotspot.Contains(e.Location) Then
                    blnAddButtonHovered = True
                    blnHandCursor = True
                    ' Jumping past the reset keeps blnAddButtonHovered True for the comparison
                    ' below.
                    GoTo SetHover
                End If
            End If
        End If
        blnAddButtonHovered = False

SetHover:
        '  Now set the proper hover behavior according to mouse hot spot.
        If mblnAddButtonHovered <> blnAddButtonHovered Then
            mblnAddButtonHovered = blnAddButtonHovered
            blnHoverChange = True
        End If

        If blnHandCursor Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If

        If blnHoverChange Then Me.Invalidate()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub
    Private Sub ucScheduleView_FTMgr_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim intCalendarWidth As Integer = 0
        On Error GoTo Err_Handler
        'Set the calendar to half of the available width, within its bounds
        intCalendarWidth = Math.Min(CInt(Me.ClientSize.Width / 2), mintCALENDARVIEW_MAX_WIDTH)
        intCalendarWidth = Math.Max(intCalendarWidth, mintCALENDARVIEW_MIN_WIDTH)

        'Set our bounds
        With pnlCalendar
            ' The calendar panel starts under the header band and fills the rest of the height on
            ' the left side.
            .SetBounds(0, mintHEADER_HEIGHT, intCalendarWidth, Me.ClientSize.Height - mintHEADER_HEIGHT)
        End With
        With ccCalendar1
            ' Centres the fixed-size calendar in the panel: (456 - 374) / 2 = 41. The calendar's
            ' top is the header height, and it is placed inside the panel, so the header height is
            ' counted in as the offset.
            .SetBounds(CInt((pnlCalendar.Width - mintCALENDAR_WIDTH) / 2), mintHEADER_HEIGHT, mintCALENDAR_WIDTH, mintCALENDAR_HEIGHT)
        End With
        With pnlScheduleDivider
            ' The divider spans only the header band at the panel's right edge. OnPaint uses its
            ' Left to place the date text over the grid side.
            .SetBounds(pnlCalendar.Right, 0, pnlScheduleDivider.Width, mintHEADER_HEIGHT)
        End With
        With grdScheduledItems
            ' The grid takes the remaining width to the right of the panel. At a client width of
            ' 1200 it starts at x = 456 and is 744 pixels wide.
            .SetBounds(pnlCalendar.Right, mintHEADER_HEIGHT, Me.ClientSize.Width - intCalendarWidth, Me.ClientSize.Height - mintHEADER_HEIGHT)
        End With

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub

    Private Sub ucScheduleView_FTMgr_Load() Handles MyBase.Load
        On Error GoTo Err_Handler

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub
#End Region

#Region "Private Subroutines"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim rectAddButtonBounds As New Rectangle
        Dim strImageKey As String = String.Empty
        Dim strHeaderText As String = String.Empty
        Dim strMainIconKey As String = String.Empty
        Dim intControlWidth As Integer = Me.ClientSize.Width
        Dim intImageLeft As Integer = 0
        Dim intImageTop As Integer = 0
        Dim intIconTextLeft As Integer = 0
        Dim intTextTop As Integer = 0
        Dim strHeaderDate As String = String.Empty
        Dim sizText As New SizeF

        'Build the form
        On Error GoTo Err_Handler
        ' Honours the redraw switch before any drawing, leaving whatever was last painted on
        ' screen.
        If Not mblnRedraw Then Exit Sub

        Dim rectControl As Rectangle = Me.ClientRectangle
        Dim intControlHeight As Integer = rectControl.Height
        Dim intControlWidth2 As Integer = rectControl.Width
        Dim ptMouseLoc As Point = Me.PointToClient(Control.MousePosition)
        Dim intMouseX As Integer = ptMouseLoc.X
        Dim intMouseY As Integer = ptMouseLoc.Y

        'Get the current date
        Dim dtCultureDate As Date
        Dim objOldCulture As Globalization.CultureInfo
        ' Formats the calendar's selected date as a long date in the language engine's culture by
        ' swapping the thread culture briefly and restoring it right after. StrConv with
        ' vbProperCase then capitalizes each word, so lower-case month and day names become
        ' title-cased.
        If Not ccCalendar1 Is Nothing Then
            objOldCulture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = mobjSession.LanguageEngine.Culture
            dtCultureDate = ccCalendar1.SelectedDate
            strHeaderDate = dtCultureDate.ToLongDateString
            strHeaderDate = StrConv(strHeaderDate, vbProperCase)
            Threading.Thread.CurrentThread.CurrentCulture = objOldCulture
        End If

        'Set the header icon
        If mblnUseCustomIcon AndAlso Not String.IsNullOrWhiteSpace(mstrCustomHeaderIcon) Then
            strMainIconKey = mstrCustomHeaderIcon
        Else
            strMainIconKey = mstrDEFAULTSCHEDULEICON
        End If

        'Set the header text
        If Not mobjSession Is Nothing AndAlso Not mblnUseCustomMessage Then
            strHeaderText = mobjSession.Lang("UC_SCHEDULEVIEW_HEADER")
        ElseIf Not String.IsNullOrWhiteSpace(mstrCustomHeaderText) Then
            strHeaderText = mstrCustomHeaderText
        Else
            strHeaderText = "Jobs"
        End If

        'Set the Icon theme
        If mblnIconIsThemed Then
            If Not mobjTheme Is Nothing Then
                If mobjTheme.IsThemeDark Then
                Else
                End If
            End If
        End If


        ' The base paint runs before the custom drawing below, so the background, header, text and
        ' button are drawn afterwards.
        MyBase.OnPaint(e)

        'Setup Graphics surface
        Dim objcgfx As Graphics = e.Graphics
        objcgfx.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        'Draw the background
        If mobjTheme Is Nothing Then
            mobjBrush.Color = Me.BackColor
        ElseIf Me.Enabled Then
            mobjBrush.Color = mobjTheme.BackgroundColor_Enabled
        Else
            mobjBrush.Color = mobjTheme.BackgroundColor_Disabled
        End If
        objcgfx.FillRectangle(mobjBrush, Me.ClientRectangle)

        ''Draw the main HEADER
        If mobjTheme Is Nothing Then
            mobjBrush.Color = Color.FromArgb(54, 169, 224)
        Else
            mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
        End If
        objcgfx.FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)

        ''Draw the main Icon when in standard view
        intIconTextLeft = mintHEADERICONLEFT
        With mobjMainImageList
            If .Images.IndexOfKey(strMainIconKey) >= 0 Then
                Dim intIconIndex As Integer = .Images.IndexOfKey(strMainIconKey)
                intImageTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images(intIconIndex).Height) / 2))
                intImageLeft = mintHEADERICONLEFT
                intIconTextLeft += .Images(intIconIndex).Width + mintHEADERICONBUFFER
                .Draw(e.Graphics, intImageLeft, intImageTop, .Images.IndexOfKey(strMainIconKey))
            End If
        End With

        'Draw the Header Text
        Dim fntHeader As New Font("Segoe UI", 10)
        mobjBrush.Color = Color.White
        sizText = objcgfx.MeasureString(strHeaderText, fntHeader)
        ' Math.Ceiling is applied to (41 - height) before dividing by 2, and CInt rounds the half
        ' to even. For a measured height of 18.6: Ceiling(22.4) = 23, 23 / 2 = 11.5, and CInt
        ' gives 12.
        intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - sizText.Height) / 2)
        objcgfx.DrawString(strHeaderText, fntHeader, mobjBrush, New Rectangle(intIconTextLeft, intTextTop, intControlWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)

        '''Draw the header date
        mobjBrush.Color = Color.White
        sizText = objcgfx.MeasureString(strHeaderDate, fntHeader)
        intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - sizText.Height) / 2)
        ' The date is drawn 14 pixels right of the divider, over the grid side. With the 456-pixel
        ' calendar panel that is x = 470.
        intIconTextLeft = pnlScheduleDivider.Left + 16 - 2
        objcgfx.DrawString(strHeaderDate, fntHeader, mobjBrush, New Rectangle(intIconTextLeft, intTextTop, intControlWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
        fntHeader.Dispose()

        'Draw the Add new item button in the top right corner
        If mblnShowAddButton Then
            ' Recomputes the hotspot as a square in the top-right corner on every paint. At a
            ' client width of 1200 it is (1159, 0, 41, 41).
            mrectAddButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
            ' A highlight fill appears only when a theme exists and the pointer is over the
            ' button. Transparent means no fill is drawn at all.
            If mobjTheme Is Nothing Then
                mobjBrush.Color = Color.Transparent
            Else
                If Not mblnAddButtonHovered Then
                    mobjBrush.Color = Color.Transparent
                Else
                    mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
                End If
            End If
            If mobjBrush.Color <> Color.Transparent Then objcgfx.FillRectangle(mobjBrush, mrectAddButtonHotspot)

            objcgfx.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            ' The plus icon is centred in the hotspot with Ceiling offsets. For a 16-pixel image:
            ' 1159 + Ceiling(12.5) = 1172 across, and 0 + 13 down. Smoothing is raised just for
            ' this draw and then dropped back to high speed.
            Dim bmp As Image = mobjMainImageList.Images("ADD_LIGHT")
            With mobjMainImageList
                .Draw(e.Graphics, CInt(mrectAddButtonHotspot.Left + Math.Ceiling((mintHEADER_HEIGHT - bmp.Width) / 2)), CInt(mrectAddButtonHotspot.Top + Math.Ceiling((mintHEADER_HEIGHT - bmp.Height) / 2)), .Images.IndexOfKey("ADD_LIGHT"))
            End With
            objcgfx.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            intControlWidth -= mrectAddButtonHotspot.Width
            bmp.Dispose()
            bmp = Nothing
        End If

        ''Draw the buttons
        If mblnAddCustomButton Then
            mlstbuttonHotSpots.Clear()
            mlstbuttonHotSpots.Add(rectAddButtonBounds)
        End If

        'Check if whole board is blacked out
        If mblnBlackedOut Then
            'Brush in a blackout
            mobjBrush.Color = mobjTheme.BlackoutColor

            'Blackout the whole Control.
            objcgfx.FillRectangle(mobjBrush, Me.ClientRectangle)
        End If


        objcgfx = Nothing

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strDescription)
        Resume Next
    End Sub


#End Region

#Region "Functions"
    ''' <summary>
    ''' Applies theme colours to the control, grid, calendar panel and divider, refreshes the
    ''' language captions, then refills the grid. A current selection is kept by row index;
    ''' otherwise highlights are cleared.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo Err_Handler
        If Not mobjTheme Is Nothing Then
            With mobjTheme
                Me.BackColor = .PrimaryHeaderForecolor
                grdScheduledItems.BackColor = .TextboxBackcolor_Enabled
                pnlCalendar.BackColor = .WorkspaceBackcolor
                pnlScheduleDivider.BackColor = .SecondaryHeaderLineColor
            End With
            With grdScheduledItems
                .Theme = mobjTheme
            End With
        Else
            ' Fallback colour when no theme is set. OnPaint uses BackColor as the background in
            ' exactly that case.
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If

        ApplyLang()

        ' Keeps the first selected row index across the refresh. RefreshView selects the last row
        ' instead if fewer rows come back.
        If grdScheduledItems.SelectedRows.Count > 0 Then
            RefreshView(False, True, grdScheduledItems.SelectedRows(0), False, 0, False)
        Else
            RefreshView(True, False, 0, False, 0, False)
        End If

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Relabels the calendar and every existing grid column in the session's language, matching
    ''' columns by the key in their Tag. Does nothing without a session or language engine. Missing
    ''' columns, such as a hidden ID column, are simply not visited.
    ''' </summary>
    Private Sub ApplyLang()
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then Exit Sub

        With ccCalendar1
            .Culture = mobjSession.LanguageEngine.Culture
            .Today = mobjSession.Lang("CALENDAR_TODAY")
        End With

        With grdScheduledItems
            For Each objGridCol As CGridCol In .GridContents.lstCols
                Select Case objGridCol.Tag.ToString
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_ID
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_ID")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_TIME
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_TIME")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_NAME
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_NAME")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_TYPE
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_TYPE")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_SOURCE
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_SOURCE")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_BOTS
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_BOTS")
                    Case mstrCOLUMN_KEY_SCHEDULEITEM_COUNTDOWN
                        objGridCol.Text = mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_COUNTDOWN")
                End Select
            Next
        End With

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "Schedule Methods"
    ''' <summary>
    ''' Opens the job schedule dialog in Add mode for the calendar's selected date. On OK the new
    ''' item is saved to the database first, then added to the in-memory collection and marked on
    ''' the calendar, and finally the grid is refreshed with the new item selected.
    ''' </summary>
    Public Sub DoCmd_AddScheduleItem()
        Dim objUser As frmScheduleItemJob = Nothing
        Dim intScheduleItemID As Integer = 0
        Dim objScheduleItem As DraroRa.CScheduleItem = Nothing
        On Error GoTo Err_Handler
        ' Without a session or its schedule collection there is nothing to add to, so the method
        ' only runs its cleanup.
        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then
            GoTo Finally_Exit
        End If

        If DirectCast(mobjSession.CurrentUser.FTOPrefVal(FOXEnum.genmFTO.UserExperienceLevel), FOXEnum.genmExperienceLevel) = FOXEnum.genmExperienceLevel.Inexperienced Then
            objUser = New frmScheduleItemJob
        Else
            objUser = New frmScheduleItemJob
        End If

        With objUser
            .Session = mobjSession
            .Mode = FOXEnum.genmFormMode.Add
            ' The dialog starts on the date chosen in the calendar, not on today.
            .CurrentDate = ccCalendar1.SelectedDate
            .ShowDialog()
            If .DialogResult = Windows.Forms.DialogResult.OK Then
                'Cache reference
                objScheduleItem = New DraroRa.CScheduleItem
                objScheduleItem = objUser.ScheduleItem

                ' The collection and calendar are updated only after the save succeeds. ScheduleID
                ' is read after the save and becomes the collection key.
                If mobjMgrConfig.SaveScheduleItemToScheduleItemsTable(objScheduleItem) Then
                    'Add the item to the list
                    intScheduleItemID = objScheduleItem.ScheduleID
                    With mobjScheduleItems
                        .Add(intScheduleItemID, objScheduleItem)
                    End With

                    With ccCalendar1
                        ' A failure to mark the calendar is only traced. The item stays in the
                        ' collection, and RefreshView re-marks all dates from the collection
                        ' anyway.
                        If .AddDatesbyScheduleObject(objScheduleItem) = False Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, objScheduleItem.ScheduleItemName & "Failed to be Added to the Calendar.", 0, 0, True, FOXEnum.genmTraceLineColor.Red, True, False)
                                End If
                            End If
                        End If
                    End With

                    ' Clears any existing highlight, then selects and scrolls to the first row
                    ' whose tag has the new ScheduleID.
                    RefreshView(True, False, 0, True, intScheduleItemID, False)
                Else
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to save Schedule Item: {" & objScheduleItem.ScheduleItemName & "}", 0, 0, True, FOXEnum.genmTraceLineColor.Black, True, False)
                End If
            End If
        End With

Finally_Exit:
        On Error Resume Next
        ' Reached on every path, including the early exit and errors, so the dialog is always
        ' closed once created.
        If Not objUser Is Nothing Then
            objUser.Close()
            objUser = Nothing
        End If
        objScheduleItem = Nothing
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Deletes the first selected schedule after a Yes/No confirmation whose wording depends on the
    ''' schedule type. The item is removed from the in-memory collection and then from the database,
    ''' and the collection entry is restored if the database removal fails.
    ''' </summary>
    Public Sub DoCmd_DeleteScheduleItem()
        Dim objScheduleItem As DraroRa.CScheduleItem = Nothing
        Dim strMessage As String = String.Empty
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then
            GoTo Finally_Exit
        End If
        ' Only the first selected row is acted on, even when several rows are selected.
        If grdScheduledItems.SelectedRows.Count = 0 Then GoTo Finally_Exit

        'Determine our selected grid row
        Dim intSelectedRow = grdScheduledItems.SelectedRows(0)

        'Get our selected grid row's tag (this should be our CScheduleItem object)
        With grdScheduledItems
            ' RefreshView stores the CScheduleItem in each row's tag, so the selected row leads
            ' straight back to its schedule.
            objScheduleItem = .GetRowTag(intSelectedRow)
        End With

        ' One-time items get the "this occurrence" wording and recurring items get the "all
        ' occurrences" wording. Any other type leaves the message empty.
        Select Case objScheduleItem.ScheduleType
            Case FOXEnum.genmScheduleType.OneTime
                strMessage = mobjSession.Lang("UC_SCHEDULEVIEW_WARNING_DELETETHISOCCURENCE")
            Case FOXEnum.genmScheduleType.RecurringOnce
                strMessage = mobjSession.Lang("UC_SCHEDULEVIEW_WARNING_DELETEALLOCCURENCES")
        End Select

        ' Any answer other than Yes abandons the delete.
        If MsgBox(strMessage, vbYesNo + vbQuestion, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING")) <> MsgBoxResult.Yes Then GoTo Finally_Exit

        'Remove from our schedule item collection
        If Not mobjScheduleItems.RemoveByKey(objScheduleItem.ScheduleID) Then
            'Error Message
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to Remove the Schedule Item (""" & objScheduleItem.ScheduleID & """) From the Collection!", 0, 0, True, FOXEnum.genmTraceLineColor.Black)
            End If
            GoTo Finally_Exit
        End If
        If Not mobjMgrConfig.RemoveScheduleItem(objScheduleItem) Then
            'Error Message
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to Remove the Schedule Item (""" & objScheduleItem.ScheduleID & """) From the Database!", 0, 0, True, FOXEnum.genmTraceLineColor.Black)
            End If
            mobjScheduleItems.Add(objScheduleItem.ScheduleID, objScheduleItem)
            GoTo Finally_Exit
        End If

        'Re-draw the view if we are successful
        RefreshView(True)

Finally_Exit:
        On Error Resume Next
        objScheduleItem = Nothing
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the job schedule dialog in Edit mode for the first selected schedule. On OK the
    ''' database is updated, the collection entry is re-keyed under the returned item's ScheduleID,
    ''' and the grid is refreshed with that item selected.
    ''' </summary>
    Public Sub DoCmd_EditScheduleItem()
        Dim objUser As frmScheduleItemJob = Nothing
        Dim intScheduleItemID As Integer = 0
        Dim objScheduleItem As DraroRa.CScheduleItem = Nothing
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then
            GoTo Finally_Exit
        End If
        If grdScheduledItems.SelectedRows.Count = 0 Then GoTo Finally_Exit

        'Determine our selected grid row
        Dim intSelectedRow = grdScheduledItems.SelectedRows(0)

        'Get our selected grid row's tag (this should be our CScheduleItem object)
        With grdScheduledItems
            objScheduleItem = .GetRowTag(intSelectedRow)
        End With

        If DirectCast(mobjSession.CurrentUser.FTOPrefVal(FOXEnum.genmFTO.UserExperienceLevel), FOXEnum.genmExperienceLevel) = FOXEnum.genmExperienceLevel.Inexperienced Then
            objUser = New frmScheduleItemJob
        Else
            objUser = New frmScheduleItemJob
        End If

        With objUser
            .Session = mobjSession
            .Mode = FOXEnum.genmFormMode.Edit
            ' The dialog receives the existing item. After OK, objUser.ScheduleItem may be a
            ' different object, so the old ID is captured before the reference is replaced.
            .ScheduleItem = objScheduleItem
            .ShowDialog()
            If .DialogResult = Windows.Forms.DialogResult.OK Then

                'Stash our ScheduleID so we can hightlight the cell when the view is refreshed
                intScheduleItemID = objScheduleItem.ScheduleID

                'Cache our new object for the rest of the sub
                objScheduleItem = objUser.ScheduleItem

                'Save to our Job_Configuration_Details table.
                If Not mobjMgrConfig.UpdateScheduleItem(objScheduleItem) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to save Schedule Item: {" & objScheduleItem.ScheduleItemName & "}", 0, 0, True, FOXEnum.genmTraceLineColor.Black, True, False)
                    GoTo Finally_Exit
                End If

                ' Remove from our objSession.ScheduleItems
                mobjScheduleItems.Remove(intScheduleItemID)

                'Retrieve the new ScheduleID.
                intScheduleItemID = objScheduleItem.ScheduleID

                'Add the item to the list
                mobjScheduleItems.Add(intScheduleItemID, objScheduleItem)

                'Redraw the appropriate Schedule Item row
                RefreshView(True, False, 0, True, intScheduleItemID, False)

            End If
        End With

Finally_Exit:
        On Error Resume Next
        If Not objUser Is Nothing Then
            objUser.Close()
            objUser = Nothing
        End If
        objScheduleItem = Nothing
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Enables or disables the first selected schedule and persists the change. The row tag is the
    ''' same object RefreshView enumerated from mobjScheduleItems, so setting Active on it changes
    ''' the collection's entry directly.
    ''' </summary>
    Public Sub DoCmd_SetActiveScheduleItem(blnActive As Boolean)
        Dim intScheduleID As Integer = 0
        Dim objScheduleItem As DraroRa.CScheduleItem = Nothing
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then
            GoTo Finally_Exit
        End If
        If grdScheduledItems.SelectedRows.Count = 0 Then GoTo Finally_Exit

        'Determine our selected grid row
        Dim intSelectedRow = grdScheduledItems.SelectedRows(0)

        With grdScheduledItems
            objScheduleItem = .GetRowTag(intSelectedRow)
        End With

        'Determine our tagged Schedule object
        objScheduleItem.Active = blnActive

        'Get our selected schedule item's ID
        intScheduleID = objScheduleItem.ScheduleID

        If Not mobjMgrConfig.UpdateScheduleItem(objScheduleItem) Then
            'Error Message
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to update the Schedule Item (""" & objScheduleItem.ScheduleID & """) in the Database!", 0, 0, True, FOXEnum.genmTraceLineColor.Black)
            End If
            GoTo Finally_Exit
        End If

        'Re-draw the view if we are successful
        RefreshView(True, False, 0, True, intScheduleID, False)

Finally_Exit:
        On Error Resume Next
        objScheduleItem = Nothing
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the first selected schedule in the details dialog, modal and owned by this control.
    ''' The dialog is closed in Finally_Exit on every path.
    ''' </summary>
    Public Sub DoCmd_ShowScheduleItemDetails()
        Dim objScheduleDetailsDiag As frmDiag_Details_FTMgr = Nothing
        Dim objScheduleItem As DraroRa.CScheduleItem = Nothing
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then
            GoTo Finally_Exit
        End If
        If grdScheduledItems.SelectedRows.Count = 0 Then GoTo Finally_Exit

        'Determine our selected grid row
        Dim intSelectedRow = grdScheduledItems.SelectedRows(0)

        'Get our selected grid row's tag (this should be our CScheduleItem object)
        With grdScheduledItems
            objScheduleItem = .GetRowTag(intSelectedRow)
        End With

        objScheduleDetailsDiag = New frmDiag_Details_FTMgr
        With objScheduleDetailsDiag
            .Session = mobjSession
            .DetailsType = FOXEnum.genmMgrFrmDiagDetailsType.Schedule
            .Schedule = objScheduleItem
            .ShowDialog(Me)
        End With

Finally_Exit:
        On Error Resume Next
        If Not objScheduleDetailsDiag Is Nothing Then
            objScheduleDetailsDiag.Close()
            objScheduleDetailsDiag = Nothing
        End If
        objScheduleItem = Nothing
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Fills the ByRef outputs for one schedule: start time, name, job type, bot count, an overall
    ''' countdown, the expired flag, and one (time, countdown, run complete) tuple per occurrence on
    ''' the calendar's selected day. It returns True only when it reaches the end; the expired
    ''' branches jump to Finally_Exit and return False with the outputs already filled.
    ''' </summary>
    Private Function GetScheduleItemInfo(ByVal objSchedule As CScheduleItem, ByRef dtScheduled As Date, ByRef strName As String, ByRef strJobType As String, ByRef strBotCount As String, ByRef strCountDown As String, ByRef blnExpired As Boolean, ByRef lstRecurringDates As List(Of Tuple(Of DateTime, String, Boolean)), Optional ByVal blnIconIsThemed As Boolean = False) As Boolean
        Dim lngThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Dim objJob As CJob = Nothing
        Dim intBotCount As Integer = 0
        Dim strDaysOfTheWeek = String.Empty
        Dim dtCurrent As DateTime = Now
        Dim tspCountDown As New TimeSpan

        On Error GoTo Err_Handler
        'Trace Message -- Intense Only
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.Black)
        End If


        ' Start pessimistic. Only the normal completion path sets True.
        GetScheduleItemInfo = False

        If objSchedule Is Nothing OrElse mobjSession Is Nothing OrElse mobjSession.Jobs Is Nothing Then
            'Log that there is nothing to evaluate
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "There is no objSchedule or Session or Job to evaluate", 0, 0, True, FOXEnum.genmTraceLineColor.Red)
            End If
        Else

            ' The full property dump is built only when tracing is on, so normal refreshes skip
            ' all these string concatenations.
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.Active -> " & objSchedule.Active & ", objScheduel.EndDate -> " & objSchedule.EndDate, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.EndDateTime -> " & objSchedule.EndDateTime.ToLongDateString & ":" & objSchedule.EndDateTime.ToLongTimeString & ", objSchedule.EndTime -> " & objSchedule.EndTime & ", objScheduel.EndType -> " & objSchedule.EndType.ToString, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.Friday -> " & objSchedule.Friday & ", objSchedule.JobIDs.Count -> " & objSchedule.JobIDs.Count.ToString & ", objScheduel.LastRunDate -> " & objSchedule.LastRunDate, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.LastRunDateTime -> " & objSchedule.LastRunDateTime.ToLongDateString & ":" & objSchedule.LastRunDateTime.ToLongTimeString & ", objSchedule.LastRunTime -> " & objSchedule.LastRunTime & ", objScheduel.Monday -> " & objSchedule.Monday, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.NumberOfDays -> " & objSchedule.NumberOfDays & ", objSchedule.NumberOfRuns -> " & objSchedule.NumberOfRuns & ", objScheduel.NumberOfWeeks -> " & objSchedule.NumberOfWeeks, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.RecurrenceRule -> " & objSchedule.RecurrenceRule.ToString & ", objSchedule.Saturday -> " & objSchedule.Saturday & ", objScheduel.ScheduleID -> " & objSchedule.ScheduleID, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.ScheduleItemName -> " & objSchedule.ScheduleItemName & ", objSchedule.ScheduleItemType -> " & objSchedule.ScheduleItemType.ToString & ", objScheduel.Source -> " & objSchedule.Source.ToString, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.ScheduleItemName -> " & objSchedule.ScheduleItemName & ", objSchedule.ScheduleItemType -> " & objSchedule.ScheduleItemType.ToString & ", objScheduel.Source -> " & objSchedule.Source.ToString, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.StartDate -> " & objSchedule.StartDate & ", objSchedule.StartDateTime -> " & objSchedule.StartDateTime.ToLongDateString & ":" & objSchedule.StartDateTime.ToLongTimeString & ", objScheduel.StartTime -> " & objSchedule.StartTime, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.Sunday -> " & objSchedule.Sunday.ToString & ", objSchedule.Thursday -> " & objSchedule.Thursday.ToString & ", objScheduel.Tuesday -> " & objSchedule.Tuesday.ToString, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.Wednesday -> " & objSchedule.Wednesday.ToString & ", objScheduel.Monday -> " & objSchedule.Monday, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule.Notes -> " & objSchedule.Notes, 0, 0, False, FOXEnum.genmTraceLineColor.Black, True, , lngThreadId)
            End If

            'Get our Job information
            strJobType = String.Empty
            strBotCount = String.Empty
            ' The first job whose JobID equals the schedule's JobIDs.Item(1) supplies the type
            ' name and the bot count. If no job matches, both strings stay empty and the row shows
            ' blank cells.
            For Each objJob In mobjSession.Jobs.Values
                If CInt(objSchedule.JobIDs.Item(1)) = objJob.JobID Then
                    strJobType = objJob.JobType.ToString
                    intBotCount = objJob.BotIDs.Count
                    strBotCount = intBotCount.ToString
                    Exit For
                End If
            Next

            'Set the Icon theme
            If blnIconIsThemed Then
                If Not mobjTheme Is Nothing Then
                    If mobjTheme.IsThemeDark Then
                    Else
                    End If
                End If
            End If

            'Populate information if item is added to the schedule
            With objSchedule
                ' Start date and time is the row time used when the schedule has no occurrences on
                ' the selected day.
                dtScheduled = .StartDateTime
                strName = .ScheduleItemName
            End With

            'Retrieve reocurring dates
            lstRecurringDates = New List(Of Tuple(Of DateTime, String, Boolean))
            Dim lstDates As List(Of DateTime)
            ' Occurrences are taken for the calendar's selected day, not for today. Browsing to
            ' another day therefore shows that day's runs.
            lstDates = objSchedule.GetListOfRecurringDatesForDay(ccCalendar1.SelectedDate)

            If Not lstDates Is Nothing AndAlso lstDates.Count > 0 Then
                For Each datDate In lstDates
                    Dim strDateCountDown As String = String.Empty
                    Dim blnRunComplete As Boolean = False

                    ' Each occurrence is compared with the current time captured once at entry.
                    ' For example, an occurrence at 14:30 with the current time 12:05:20 gives
                    ' 2:24:40, which GetCountDownStringFromTimeSpan renders as hours plus minutes.
                    ' The "now" text appears only when the two times are exactly equal.
                    Select Case objSchedule.EndType
                        Case FOXEnum.genmScheduleEndType.NumberOfIterations
                            ' Runs remain only when NumberOfRuns is numeric and greater than
                            ' RunsPerformed. Otherwise every occurrence is shown as past and
                            ' complete.
                            If IsNumeric(objSchedule.NumberOfRuns) AndAlso CInt(objSchedule.NumberOfRuns) > objSchedule.RunsPerformed Then
                                'Set Countdown and proceed
                                If datDate < dtCurrent Then
                                    'Job is Past, no need to countdown until its tomorrow
                                    strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                    blnRunComplete = True
                                ElseIf datDate > dtCurrent Then
                                    'Countdown normally
                                    tspCountDown = datDate.Subtract(dtCurrent)
                                    strDateCountDown = GetCountDownStringFromTimeSpan(tspCountDown)
                                Else
                                    'Job is NOW and about to occur in a minute.
                                    strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_NOW")
                                End If
                            Else
                                'The schedule has run out
                                strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                blnRunComplete = True
                            End If
                        Case FOXEnum.genmScheduleEndType.ScheduledDate
                            ' An end date and time exactly equal to the current time counts as
                            ' ended, the same as an earlier one.
                            If objSchedule.EndDateTime < dtCurrent Then
                                strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                blnRunComplete = True
                            ElseIf objSchedule.EndDateTime > dtCurrent Then
                                'Run the schedule normally.
                                If datDate < dtCurrent Then
                                    'Job is Past, no need to countdown until its tomorrow
                                    strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                    blnRunComplete = True
                                ElseIf datDate > dtCurrent Then
                                    'Countdown normally
                                    tspCountDown = datDate.Subtract(dtCurrent)
                                    strDateCountDown = GetCountDownStringFromTimeSpan(tspCountDown)
                                Else
                                    'Job is NOW and about to occur in a minute.
                                    strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_NOW")
                                End If
                            Else
                                'The schedule has ended
                                strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                blnRunComplete = True
                            End If
                        Case FOXEnum.genmScheduleEndType.Manual
                            If datDate < dtCurrent Then
                                'Job is Past, no need to countdown until its tomorrow
                                strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                                blnRunComplete = True
                            ElseIf datDate > dtCurrent Then
                                'Countdown normally
                                tspCountDown = datDate.Subtract(dtCurrent)
                                strDateCountDown = GetCountDownStringFromTimeSpan(tspCountDown)
                            Else
                                'Job is NOW and about to occur in a minute.
                                strDateCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_NOW")
                            End If
                    End Select
                    ' Every occurrence produces one tuple. Its countdown text and completion flag
                    ' are shown per row instead of the overall values below.
                    lstRecurringDates.Add(New Tuple(Of DateTime, String, Boolean)(datDate, strDateCountDown, blnRunComplete))
                Next
            End If


            ' The overall countdown is used when there are no per-day occurrences. An inactive
            ' schedule shows only the disabled text, and blnExpired is left as the caller passed
            ' it.
            If objSchedule.Active Then
                Select Case objSchedule.EndType
                    Case FOXEnum.genmScheduleEndType.NumberOfIterations
                        If IsNumeric(objSchedule.NumberOfRuns) AndAlso CInt(objSchedule.NumberOfRuns) > objSchedule.RunsPerformed Then
                            'Set Countdown and proceed
                            strCountDown = GetNextScheduleOccurrence(objSchedule, blnExpired)
                        Else
                            'The schedule has run out
                            strCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                            blnExpired = True
                            GoTo Finally_Exit
                        End If
                    Case FOXEnum.genmScheduleEndType.ScheduledDate
                        If objSchedule.EndDateTime < dtCurrent Then
                            'The schedule has ended
                            strCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                            blnExpired = True
                            GoTo Finally_Exit
                        ElseIf objSchedule.EndDateTime > dtCurrent Then
                            'Run the schedule normally.
                            strCountDown = GetNextScheduleOccurrence(objSchedule, blnExpired)
                        Else
                            'The schedule has ended
                            strCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
                            blnExpired = True
                            GoTo Finally_Exit
                        End If
                    Case FOXEnum.genmScheduleEndType.Manual
                        ' Manual schedules never end by themselves, so only the next occurrence
                        ' decides the text.
                        strCountDown = GetNextScheduleOccurrence(objSchedule, blnExpired)
                End Select
            Else
                strCountDown = mobjSession.Lang("UC_SCHEDULEVIEW_DISABLED")
            End If

            GetScheduleItemInfo = True
        End If

Finally_Exit:
        On Error Resume Next
        'Trace Message -- Intense Only
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.Black)
        End If
        Exit Function

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the pixel width, in Segoe UI 10, of the longest text in the given column over rows 1
    ''' to RowCount. "Longest" is chosen by character count, not by measured width. With no rows the
    ''' result stays 0.
    ''' </summary>
    Private Function GetLengthOfLongestColValue(ByVal intColumnNumber As Integer) As Integer
        Dim strLongestRowString As String = String.Empty
        Dim sizString As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10)
        Dim strGridContents As String = String.Empty

        'Beging code
        On Error GoTo Err_Handler

        If grdScheduledItems Is Nothing OrElse grdScheduledItems.RowCount = 0 Then GoTo Finally_Exit

        GetLengthOfLongestColValue = 0 'Complete this first
        For intCtr As Integer = 1 To grdScheduledItems.RowCount
            With grdScheduledItems
                strGridContents = .GetCellText(intCtr, intColumnNumber)
                If strGridContents.Length > strLongestRowString.Length Then strLongestRowString = strGridContents
            End With
        Next

        sizString = TextRenderer.MeasureText(strLongestRowString, objFont)
        GetLengthOfLongestColValue = sizString.Width

Finally_Exit:
        On Error Resume Next
        objFont = Nothing
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Same measurement over the names of all schedules in the collection, whether or not they
    ''' appear on the selected day. Returns 0 when there is no session or schedule collection.
    ''' </summary>
    Private Function GetLengthOfLongestScheduleItemName() As Integer
        Dim strLongestRowString As String = String.Empty
        Dim sizString As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10)
        Dim strScheduleName As String = String.Empty

        'Beging code
        On Error GoTo Err_Handler

        If mobjSession Is Nothing OrElse mobjSession.ScheduleItems Is Nothing Then GoTo Finally_Exit

        GetLengthOfLongestScheduleItemName = 0 'Complete this first
        For Each objSchedule As CScheduleItem In mobjScheduleItems.Values
            strScheduleName = objSchedule.ScheduleItemName
            If strScheduleName.Length > strLongestRowString.Length Then strLongestRowString = strScheduleName
        Next

        sizString = TextRenderer.MeasureText(strLongestRowString, objFont)
        GetLengthOfLongestScheduleItemName = sizString.Width

Finally_Exit:
        On Error Resume Next
        objFont = Nothing
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Turns a span into at most two parts. Days alone; otherwise hours with minutes; otherwise
    ''' minutes; otherwise the "less than one minute" text. Seconds are never shown. For example, 1
    ''' day 5 h gives only the day part, 2 h 24 m gives both parts, and 0 h 45 s gives the
    ''' less-than-a-minute text.
    ''' </summary>
    Private Function GetCountDownStringFromTimeSpan(ByVal tspTimeSpan As TimeSpan, Optional blnExcludeDay As Boolean = False, Optional blnExcludeHr As Boolean = False, Optional blnExcludeMin As Boolean = False, Optional blnExcludeSec As Boolean = False) As String
        Dim strCountDown As String = String.Empty
        Dim dtCountDown As Date = Nothing
        Dim strLessThanAMin As String = String.Empty
        Dim strMinStep As String = String.Empty
        Dim strHrStep As String = String.Empty
        Dim strDayStep As String = String.Empty
        Dim blnDisplayLessThanAMin As Boolean = False
        Dim blnDisplayMinStep As Boolean = False
        Dim blnDisplayHrStep As Boolean = False
        Dim blnDisplayDayStep As Boolean = False

        On Error GoTo Err_Handler
        GetCountDownStringFromTimeSpan = ""

        ' Without a session there is no language to build the text, so an empty string is
        ' returned.
        If mobjSession Is Nothing Then GoTo Finally_Exit

        'Set the day description
        If tspTimeSpan.Days <> 0 Then
            If Not mobjSession.LanguageEngine Is Nothing Then
                strDayStep = tspTimeSpan.Days.ToString & " " & IIf(tspTimeSpan.Days = 1, mobjSession.Lang("GENERAL_TIME_DAY"), mobjSession.Lang("GENERAL_TIME_DAYS"))
            Else
                strDayStep = tspTimeSpan.Days.ToString & " day" & IIf(tspTimeSpan.Days = 1, "", "s")
            End If
            ' An excluded unit is still formatted but not displayed. Its amount is not carried
            ' into the smaller units: 1 day 3 h with days excluded shows only the 3 hours part.
            If Not blnExcludeDay Then blnDisplayDayStep = True
        End If

        'Set the hour description
        If tspTimeSpan.Hours <> 0 Then
            If Not mobjSession.LanguageEngine Is Nothing Then
                strHrStep = tspTimeSpan.Hours.ToString & " " & IIf(tspTimeSpan.Hours = 1, mobjSession.Lang("GENERAL_TIME_HR"), mobjSession.Lang("GENERAL_TIME_HRS"))
            Else
                ' Without a language engine the English hour text carries a trailing full stop,
                ' for example "2 hours.", which the other units do not.
                strHrStep = tspTimeSpan.Hours.ToString & " hour" & IIf(tspTimeSpan.Hours = 1, "", "s") & "."
            End If
            If Not blnExcludeHr Then blnDisplayHrStep = True
        End If

        'Set the minute description
        If tspTimeSpan.Minutes <> 0 Then
            If Not mobjSession.LanguageEngine Is Nothing Then
                strMinStep = tspTimeSpan.Minutes.ToString & " " & IIf(tspTimeSpan.Minutes = 1, mobjSession.Lang("GENERAL_TIME_MIN"), mobjSession.Lang("GENERAL_TIME_MINS"))
            Else
                strMinStep = tspTimeSpan.Minutes.ToString & " minute" & IIf(tspTimeSpan.Minutes = 1, "", "s")
            End If
            If Not blnExcludeMin Then blnDisplayMinStep = True
        End If

        'Build the last string
        strLessThanAMin = mobjSession.Lang("GENERAL_TIME_LESSTHAN1MIN")

        'Figure out which strings to show
        If blnDisplayDayStep Then
            blnDisplayDayStep = True 'We want to display it
            blnDisplayHrStep = False 'We only want to show a days step
            blnDisplayMinStep = False 'We only want to show a days step
            blnDisplayLessThanAMin = False 'We only want to show a days step
        ElseIf blnDisplayHrStep Then
            blnDisplayDayStep = False
            blnDisplayHrStep = True 'We want to display it
            ' Minutes always accompany hours. When the minutes are zero, strMinStep is empty and
            ' only a space is added, which the final Trim removes, leaving just the hours.
            blnDisplayMinStep = True 'Along with the minutes
            blnDisplayLessThanAMin = False
        ElseIf blnDisplayMinStep Then
            blnDisplayDayStep = False
            blnDisplayHrStep = False
            blnDisplayMinStep = True 'We want to display it
            blnDisplayLessThanAMin = False
        Else
            blnDisplayDayStep = False
            blnDisplayHrStep = False
            blnDisplayMinStep = False
            blnDisplayLessThanAMin = True 'We want to display it
        End If

        strCountDown = IIf(blnDisplayDayStep, strDayStep & " ", "") & IIf(blnDisplayHrStep, strHrStep & " ", "") & IIf(blnDisplayMinStep, strMinStep & " ", "") & IIf(blnDisplayLessThanAMin, strLessThanAMin, "")
        strCountDown = strCountDown.Trim

Finally_Exit:
        On Error Resume Next
        'Set the return
        GetCountDownStringFromTimeSpan = strCountDown
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the countdown text to the schedule's next run, measured from the selected calendar
    ''' day at the current hour and minute with seconds zeroed. A run earlier than the real current
    ''' time sets blnExpired and returns the past text.
    ''' </summary>
    Private Function GetNextScheduleOccurrence(objSchedule As CScheduleItem, ByRef blnExpired As Boolean) As String
        Dim strResult As String = String.Empty
        Dim tspCountDown As New TimeSpan
        Dim dtCurrent As Date = Date.Now
        Dim dtSchedule As Date = Nothing

        On Error GoTo Err_Handler
        GetNextScheduleOccurrence = ""

        If mobjSession Is Nothing Then GoTo Finally_Exit

        'Get time from next recurence
        Dim datCurrent As DateTime = New Date(ccCalendar1.SelectedDate.Year, ccCalendar1.SelectedDate.Month, ccCalendar1.SelectedDate.Day, dtCurrent.Hour, dtCurrent.Minute, 0)
        dtSchedule = objSchedule.GetNextRecurringRunDate(datCurrent)
        ' The search start has seconds zeroed but dtCurrent does not. A run exactly at the search
        ' start on today's date is therefore usually earlier than now and reported as past.
        If dtSchedule < dtCurrent Then
            'Job is Past, no need to countdown until its tomorrow
            strResult = mobjSession.Lang("UC_SCHEDULEVIEW_PAST")
            blnExpired = True
        ElseIf dtSchedule > dtCurrent Then
            'Countdown normally
            tspCountDown = dtSchedule.Subtract(dtCurrent)
            strResult = GetCountDownStringFromTimeSpan(tspCountDown)
        Else
            'Job is NOW and about to occur in a minute.
            strResult = mobjSession.Lang("UC_SCHEDULEVIEW_NOW")
        End If

Finally_Exit:
        On Error Resume Next
        'Set the return
        GetNextScheduleOccurrence = strResult
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Measured width of a string in Segoe UI 10 plus 10 pixels of padding. RefreshView compares it
    ''' with the name cell width to decide whether to autosize that column.
    ''' </summary>
    Private Function GetStringLength(strString As String) As Integer
        Dim sizString As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10)

        'Beging code
        On Error GoTo Err_Handler
        GetStringLength = 0 'Complete this first

        sizString = TextRenderer.MeasureText(strString, objFont)
        GetStringLength = sizString.Width + 10

        On Error Resume Next
        objFont.Dispose()
        objFont = Nothing
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Caches the new diagnostic-tools mode and shows the ID column for every mode except Disabled.
    ''' It then rebuilds the columns and rows through UpdateScheduleView. A repeat of the cached
    ''' mode, or a missing diag, changes nothing.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(venmDiagnostMode As FOXEnum.genmDiagToolsMode)
        On Error GoTo Err_Handler
        If mvenmDiagnosticToolsMode = venmDiagnostMode OrElse mobjDiag Is Nothing Then Exit Sub
        mblnDiagModeChanged = True
        mvenmDiagnosticToolsMode = venmDiagnostMode
        If mvenmDiagnosticToolsMode <> FOXEnum.genmDiagToolsMode.Disabled Then
            mblnShowId = True
        Else
            mblnShowId = False
        End If

        UpdateScheduleView()

        On Error Resume Next
        Exit Sub

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Decides whether a schedule has a row on the given day; the time of day is ignored. One-time
    ''' items match on their start day. Recurring items match on their start day or on any recurring
    ''' date for that day. Batch-file, condition-based and any other types always return False, so
    ''' they never appear in the grid.
    ''' </summary>
    Private Function IsScheduleItemValid(objSchedule As CScheduleItem, dtCurDate As Date) As Boolean
        Dim fntTextFont As New System.Drawing.Font("Segoe UI", 10)

        'Beging code
        On Error GoTo Err_Handler

        'Complete this first
        IsScheduleItemValid = False

        'Set our Starting Coords
        With objSchedule
            Select Case .ScheduleType
                Case FOXEnum.genmScheduleType.OneTime
                    If .StartDateTime.Year = dtCurDate.Year Then
                        If .StartDateTime.Month = dtCurDate.Month Then
                            If .StartDateTime.Day = dtCurDate.Day Then
                                IsScheduleItemValid = True
                            End If
                        End If
                    End If
                Case FOXEnum.genmScheduleType.RecurringOnce

                    'Add the Starting date to the list if it equals dtCurDate
                    If .StartDateTime.Year = dtCurDate.Year Then
                        If .StartDateTime.Month = dtCurDate.Month Then
                            If .StartDateTime.Day = dtCurDate.Day Then
                                IsScheduleItemValid = True
                                Exit Select
                            End If
                        End If
                    End If

                    'Iterate through each recurring date of the day
                    Dim lstDates = objSchedule.GetListOfRecurringDatesForDay(dtCurDate)
                    ' No occurrence list means the recurring item is not on this day, unless its
                    ' start day already matched above.
                    If lstDates Is Nothing Then Exit Select

                    For Each item In lstDates
                        If item.Year = dtCurDate.Year AndAlso item.Month = dtCurDate.Month AndAlso item.Day = dtCurDate.Day Then
                            IsScheduleItemValid = True
                            Exit For
                        End If
                    Next

                Case FOXEnum.genmScheduleType.BatcheFile
                Case FOXEnum.genmScheduleType.ConditionBased
            End Select
        End With

        On Error Resume Next
        fntTextFont.Dispose()
        Exit Function

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Function

    ''' <summary>
    ''' Rebuilds the grid columns in the session's language: an optional ID column, then time, name,
    ''' type, source, bots and countdown. The name column width is the larger of 300 and the longest
    ''' measured schedule name. Does nothing without a language engine.
    ''' </summary>
    Public Sub ResetGrid()
        Dim intScheduleNameWidth As Integer = 0

        'Begin code
        On Error GoTo Err_Handler
        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then Exit Sub

        intScheduleNameWidth = GetLengthOfLongestScheduleItemName()
        ' For example, a longest measured name of 420 pixels gives 420, and one of 180 pixels
        ' gives 300.
        intScheduleNameWidth = IIf(intScheduleNameWidth > 300, intScheduleNameWidth, 300)

        'Setup our grid columns
        With grdScheduledItems
            .Reset()

            'Column No. 1 - IDs
            If mblnShowId Then .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_ID"), mintCOLUMN_WIDTH_ID, 10, True, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_ID)

            'Column No. 2 - TIME
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_TIME"), mintCOLUMN_WIDTH_TIME, 100, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_TIME)

            'Column No. 3 - Name
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_NAME"), intScheduleNameWidth, 100, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_NAME)

            'Column No. 4 - Type
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_TYPE"), mintCOLUMN_WIDTH_TYPE, 100, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_TYPE)

            'Column No. 5 - Source
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_SOURCE"), mintCOLUMN_WIDTH_SOURCE, mintCOLUMN_WIDTH_SOURCE, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_SOURCE, ValleMex.CGridCol.menmTextAlignment.Center)

            'Column No. 6 - BOTS
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_BOTS"), mintCOLUMN_WIDTH_BOTS, 100, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_BOTS)

            'Column No. 7 - COUNTDOWN
            .AddColumn(mobjSession.Lang("UC_SCHEDULEVIEW_GRID_SCHEDULE_COUNTDOWN"), mintCOLUMN_WIDTH_COUNTDOWN, 100, False, False, False, 0, mstrCOLUMN_KEY_SCHEDULEITEM_COUNTDOWN)

            ' The time column sorts as a date, not as text, so user sorting keeps chronological
            ' order.
            With .Column(.ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_TIME))
                .SortType = FOXEnum.genmSortListComparisonType.NumericDate
            End With
        End With

        On Error Resume Next
        Exit Sub

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds columns and rows while keeping the selection position. The first selected row
    ''' index, default 1, is remembered before the reset and reselected afterwards if the grid had
    ''' rows.
    ''' </summary>
    Public Sub UpdateScheduleView()
        Dim blnRowsExist As Boolean = False
        Dim intSelectedRowI As Integer = 1

        'Begin Code
        On Error GoTo Err_Handler
        'Get the active row before the update
        blnRowsExist = (grdScheduledItems.RowCount > 0)

        'If there are items in the grid, determine the active row
        If grdScheduledItems.SelectedRows.Count > 0 Then
            intSelectedRowI = grdScheduledItems.SelectedRows(0)
        End If

        'Reset our Grid
        ResetGrid()

        ' RefreshView clamps the remembered index. If row 7 was selected and only 5 rows come
        ' back, row 5 is selected.
        If Not blnRowsExist Then
            'If nothing exists, we simply want to refill our grid
            RefreshView()
        Else
            'Else, we refill and re-highlight the active row
            RefreshView(False, True, intSelectedRowI)
        End If

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Picking a day changes which schedules and occurrences qualify, so the grid is refilled with
    ''' highlights cleared. The header is repainted because it shows the selected date.
    ''' </summary>
    Private Sub ccCalendar1_DateClicked(dtDate As DateTime) Handles ccCalendar1.DateClicked
        On Error GoTo Err_Handler

        'update the calendar date
        RefreshView(True)
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same refill and repaint when the calendar shows another month.
    ''' </summary>
    Private Sub ccCalendar1_MonthChanged(intMonth As Integer, intYear As Integer) Handles ccCalendar1.MonthChanged
        On Error GoTo Err_Handler

        'update the calendar date
        RefreshView(True)
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the calendar's selected date. Schedules are collected into a list
    ''' sorted by time, and each entry becomes a row tagged with its CScheduleItem. The method can
    ''' then clear highlights, reselect a row index (clamped to the last row), or select the first
    ''' row carrying a given ScheduleID.
    ''' </summary>
    Public Sub RefreshView(Optional blnClearHighlightedRow As Boolean = False, Optional blnHighlightRow As Boolean = False, Optional intRowToHighlight As Integer = 0, Optional blnHighlightedScheduleByID As Boolean = False, Optional intScheduleIDToHighlight As Integer = 0, Optional blnShowID As Boolean = False)
        Dim lngRow As Integer = 0
        Dim datTime As DateTime = Nothing
        Dim datCurrentDate As DateTime = Nothing
        Dim strScheduleItemName As String = String.Empty
        Dim strType As String = String.Empty
        Dim strBotCount As String = String.Empty
        Dim strCountDown As String = String.Empty
        Dim strDateTimeText As String = String.Empty
        Dim blnExpired As Boolean = False
        Dim lstRecurringDates As List(Of Tuple(Of DateTime, String, Boolean)) = Nothing
        Dim objUnsortedGridContents As List(Of Tuple(Of CScheduleItem, DateTime, String, String, String, String, Boolean)) = Nothing
        Dim objCursor As Cursor = Cursor.Current
        Dim objOldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

        On Error GoTo Err_Handler
        ' Outside the Schedules view, or without a session, only the cleanup in Finally_Exit runs.
        If mvenmCurrentView <> FOXEnum.genmMgrView.Schedules OrElse mobjSession Is Nothing Then GoTo Finally_Exit

        ' Wait cursor for the rebuild. The original cursor is restored in Finally_Exit.
        Cursor.Current = Cursors.WaitCursor
        datCurrentDate = ccCalendar1.SelectedDate

        'Ensure our list
        objUnsortedGridContents = New List(Of Tuple(Of CScheduleItem, DateTime, String, String, String, String, Boolean))

        With grdScheduledItems
            ' Painting is held off during the bulk rebuild and turned back on, followed by a
            ' refresh, once every row and highlight is set.
            .Redraw = False
            .RemoveAllRows()
            ' Calendar marks are cleared and then re-added for every schedule, including those
            ' filtered out below, so the month view marks all scheduled dates and not just the
            ' selected day.
            ccCalendar1.ClearMarkedDates()

            For Each objScheduleItem As CScheduleItem In mobjScheduleItems.Values
                Dim blnExpiredSchedule As Boolean = False
                ccCalendar1.AddDatesbyScheduleObject(objScheduleItem)
                If IsScheduleItemValid(objScheduleItem, datCurrentDate) = False Then Continue For
                If Not objScheduleItem Is Nothing Then
                    ' A False result only adds a trace entry. Expired schedules also return False,
                    ' yet their outputs are filled, so they are still listed.
                    If Not GetScheduleItemInfo(objScheduleItem, datTime, strScheduleItemName, strType, strBotCount, strCountDown, blnExpiredSchedule, lstRecurringDates) Then
                        'Log If needed
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "GetGridInfoFromSchedule(" & objScheduleItem.ScheduleItemName & ", " & datTime & ", " & strScheduleItemName & ", " & strType & ", " & strBotCount & ", " & strCountDown & ") FAILED!", 0, 0, True, FOXEnum.genmTraceLineColor.Red)
                        End If
                    End If
                    ' A schedule with occurrences on the selected day becomes one entry per
                    ' occurrence with its own countdown. Otherwise it becomes a single entry with
                    ' the overall countdown and expired flag.
                    If Not lstRecurringDates Is Nothing AndAlso lstRecurringDates.Count > 0 Then
                        'Add each item to an unsorted collection...
                        For Each objDateInfo As Tuple(Of DateTime, String, Boolean) In lstRecurringDates
                            objUnsortedGridContents.Add(New Tuple(Of CScheduleItem, DateTime, String, String, String, String, Boolean)(objScheduleItem, objDateInfo.Item1, strScheduleItemName, strType, strBotCount, objDateInfo.Item2, objDateInfo.Item3))
                        Next
                    Else
                        'Adds one Item to the unsorted collection
                        objUnsortedGridContents.Add(New Tuple(Of CScheduleItem, DateTime, String, String, String, String, Boolean)(objScheduleItem, datTime, strScheduleItemName, strType, strBotCount, strCountDown, blnExpiredSchedule))
                    End If
                Else
                    'Log the fact that no schedule item was found...
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objSchedule is NOTHING row count -> '" & .RowCount & "'.", 0, 0, True, FOXEnum.genmTraceLineColor.Red)
                    End If
                End If
            Next

            'Sort our items and then place within the grid
            Threading.Thread.CurrentThread.CurrentCulture = mobjSession.LanguageEngine.Culture
            ' Ascending by occurrence time. List.Sort is not stable, so entries with identical
            ' times may appear in either order.
            objUnsortedGridContents.Sort(Function(x, y) x.Item2.CompareTo(y.Item2))
            For Each objScheduleItem In objUnsortedGridContents
                'Place in the grid
                Dim objSchedule = objScheduleItem.Item1
                datTime = objScheduleItem.Item2
                strScheduleItemName = objScheduleItem.Item3
                strType = objScheduleItem.Item4
                strBotCount = objScheduleItem.Item5
                strCountDown = objScheduleItem.Item6
                blnExpired = objScheduleItem.Item7

                Dim strDayMonthPattern As String
                'Step #1, add a row
                .AddRow(Nothing, Nothing)
                ' The new row is appended last, so its index equals the new row count.
                lngRow = .RowCount

                'To the tag, place in the CScheduleItem Object for later recall
                .SetRowTag(lngRow, objSchedule)

                'Disable the item if applicable
                If blnExpired AndAlso Not mobjTheme Is Nothing Then
                    ' Expired rows are greyed only when a theme exists to supply the disabled
                    ' colour.
                    .SetRowForecolor(lngRow, mobjTheme.ItemForecolor_Disabled)
                End If

                'Step #2, add the ID of the Key where we can get the Schedule Info from!
                If mblnShowId Then .SetCellText(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_ID), objSchedule.ScheduleID.ToString, False)


                ''Step #3 Time/Date
                strDayMonthPattern = mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortDatePattern
                ' Removes the year and the separators around it from the culture's short date
                ' pattern. "M/d/yyyy" becomes "M/d", "dd.MM.yyyy" becomes "dd.MM", and
                ' "yyyy-MM-dd" becomes "MM-dd".
                strDayMonthPattern = System.Text.RegularExpressions.Regex.Replace(strDayMonthPattern, "[^dM]*y+[^dM]*", "")
                ' The time part is lower-cased, so an AM/PM designator appears as "am"/"pm".
                strDateTimeText = datTime.ToString(strDayMonthPattern) & " " & datTime.ToString(mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortTimePattern).ToLower
                .SetCellText(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_TIME), strDateTimeText, False)

                'Step #3 Name
                .Cell(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_NAME)).Text = strScheduleItemName
                If .Cell(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_NAME)).Text <> "" Then
                    ' Widens the name column when the cell is narrower than the padded text width,
                    ' so long names are not cut off.
                    If .GetCellBounds(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_NAME)).Width < GetStringLength(strScheduleItemName) Then
                        .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_NAME) - 1)
                    End If
                End If

                'Step #4 TYPE
                .SetCellText(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_TYPE), strType, False)

                'Step #4 Source
                .SetCellMainIcon(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_SOURCE), "SCHEDULE")

                'Step #5, Bots
                .SetCellText(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_BOTS), strBotCount, False)

                ''Step #7 Countdown
                .SetCellText(lngRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_COUNTDOWN), strCountDown, False)

                'Step #8, Add Notes if applicable
                .SetRowNotes(lngRow, objSchedule.Notes)

            Next

            'Highlight Item at current location
            If blnClearHighlightedRow Then .ClearGridHighlights()
            If blnHighlightRow Then
                ' An index past the end falls back to the last row. An empty grid gets no
                ' selection.
                If .RowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight, False, True)
                    .ScrollRowIntoView(intRowToHighlight)
                Else
                    If .RowCount > 0 Then .SetSelectedRow(.RowCount, False, True)
                End If
            End If
            If blnHighlightedScheduleByID Then
                ' A recurring schedule can occupy several rows. The first, earliest row with the
                ' matching ID is selected and scrolled into view.
                For intCtr As Integer = 1 To .RowCount
                    If DirectCast(.GetRowTag(intCtr), CScheduleItem).ScheduleID = intScheduleIDToHighlight Then
                        .SetSelectedRow(intCtr, True, True)
                        .ScrollRowIntoView(intCtr)
                        Exit For
                    End If
                Next
            End If
            .Redraw = True

            .Refresh()
        End With

Finally_Exit:
        On Error Resume Next
        Cursor.Current = objCursor
        ' The culture is put back only if it was changed, including when an error skipped part of
        ' the method.
        If Not Threading.Thread.CurrentThread.CurrentCulture Is objOldCulture Then Threading.Thread.CurrentThread.CurrentCulture = objOldCulture

        objCursor = Nothing
        lstRecurringDates = Nothing
        objUnsortedGridContents = Nothing
        Exit Sub

Err_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub grdScheduledItems_DeleteClicked() Handles grdScheduledItems.DeleteClicked
        On Error GoTo Err_Handler
        DoCmd_DeleteScheduleItem()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    Private Sub grdScheduledItems_EditClicked() Handles grdScheduledItems.EditClicked
        On Error GoTo Err_Handler
        DoCmd_EditScheduleItem()

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        'Trace Message
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Right-click below the grid header asks the host for a context menu. The Active flag comes
    ''' from the selected schedule only when exactly one row is selected; otherwise it stays True.
    ''' </summary>
    Private Sub grdScheduledItems_MouseDown(sender As Object, e As MouseEventArgs) Handles grdScheduledItems.MouseDown
        Dim blnActive As Boolean = True
        On Error GoTo Err_Handler
        If Not Me.Enabled Then Exit Sub

        'Display the context menu
        If e.Y > grdScheduledItems.HeaderHeight Then
            If e.Button = MouseButtons.Right Then
                If grdScheduledItems.SelectedRows.Count = 1 Then blnActive = DirectCast(grdScheduledItems.GetRowTag(grdScheduledItems.SelectedRows(0)), CScheduleItem).Active
                RaiseEvent ShowContextMenu(grdScheduledItems.PointToScreen(e.Location), FOXEnum.genmMgrView.Schedules, blnActive, grdScheduledItems.SelectedRows.Count)
            End If
        End If

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on each scheduler tick to refresh the countdowns. Off the UI thread it re-invokes
    ''' itself on the UI thread and returns. An existing selection is kept by row index; otherwise
    ''' highlights are cleared.
    ''' </summary>
    Private Sub mobjSchedulerThread_TimerElapsed() Handles mobjSchedulerThread.TimerElapsed
        Dim blnClearHighlightedRow As Boolean = True
        Dim blnHighlightRow As Boolean = False
        Dim intRowToHighlight As Integer = 0
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New Action(AddressOf mobjSchedulerThread_TimerElapsed))
                Exit Sub
            End If
            With grdScheduledItems
                If .SelectedRows.Count > 0 Then
                    blnClearHighlightedRow = False
                    blnHighlightRow = True
                    intRowToHighlight = .SelectedRows(0)
                End If
            End With
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Of Boolean, Boolean, Integer)(AddressOf RefreshView), blnClearHighlightedRow, blnHighlightRow, intRowToHighlight)
                Exit Sub
            Else
                RefreshView(blnClearHighlightedRow, blnHighlightRow, intRowToHighlight)
            End If
        Catch ex As Exception
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.Red)
            End If
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End Try
    End Sub


#End Region

#Region "Form Events Delegated from the Theme"
    ''' <summary>
    ''' Forwards the diag's mode change. Handled_DiagnosticModeChanged ignores a mode equal to the
    ''' cached one.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As FOXEnum.genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
        On Error GoTo Err_Handler
        On Error Resume Next
        Handled_DiagnosticModeChanged(venmDiagToolsMode)
        Exit Sub

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub

    ''' <summary>
    ''' Re-applies colours, captions and rows when the theme changes, then repaints the header band.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo Err_Handler
        On Error Resume Next
        ApplyTheme()
        Me.Invalidate()
        Exit Sub

Err_Handler:
        'Error Handler
        Dim intErr As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError, 0, FOXEnum.genmTraceLineColor.Red)
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErr, strError)
        Resume Next
    End Sub


#End Region

End Class
