Imports FoxHub
Imports System.Reflection
Imports ValleMex
Imports FOXCore
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports DraroRa
Imports FOXThemes

Namespace Global.JalvaBex
Public Class ucProjectBar_FTMgr

    '==========================================
    '  CONSTANTS
    '==========================================

    '---This const dictates the pixel width of the project bar when 
    '   in the collapsed state.
    Private Const mintPROJECTBAR_COLLAPSEDWIDTH As Integer = 125

    '---This const dictates the pixel width of the project bar when 
    '   in the expanded state.
    Private Const mintPROJECTBAR_EXPANDEDWIDTH As Integer = 310

    Private Const mintHEADER_HEIGHT As Integer = 30
    ''' <summary>
    ''' This is the height of each button on the add panel. Sidebar items use 29 instead, which is
    ''' passed to DrawMenuItem.
    ''' </summary>
    Private Const mintITEM_HEIGHT As Integer = 36


    '==========================================
    '  ENUMS AND STRUCTURES
    '==========================================

    Public Enum menmProjectBarType
        ItemsView
        ProjectImport
    End Enum

    Private Enum menmDisplayMode
        Collapsed
        Expanded
    End Enum

    Private Enum menmShowCountStyle
        DoNotShow
        Count
        Checkmark
    End Enum

    '==========================================
    '  EVENTS
    '==========================================

    '---Event is raised when the user clicks on one
    '   of the menu items and the view center needs
    '   to update itself.
    Public Event ViewChanged(ByVal venmNewView As genmViewCenterViewFTMgr)

    '---Event is raised when the user wants to blackout the screen.
    Public Event StartBlackout()

    '---Event is raised when the user wants to stop the blackout.
    Public Event StopBlackOut()

    '---Event raised when the user wants to add an item.
    Public Event PromptUserToAddItem(ByVal venmItemToAdd As genmViewCenterViewFTMgr)

    '---Event is raised when the user wants to import.
    Public Event ImportClicked()


    '==========================================
    '  PROPERTIES
    '==========================================

    Public Property BlackedOut() As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(value As Boolean)
            On Error GoTo Error_Handler

            '---Do nothing if the value is unchanged.
            If mblnBlackedOut = value Then Exit Property

            '---Enable or disable the control.
            mblnBlackedOut = value

            '---Ensure redraw
            Me.Invalidate()

            ' The scrollbar follows the bar's blackout state.
            ucVerticalScrollbar.BlackedOut = mblnBlackedOut

            On Error Resume Next
            Exit Property

Error_Handler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

            Resume Next
        End Set
    End Property

    Public Property CurrentUser() As CUser
        Get
            Return mobjCurrentUser
        End Get
        Set(value As CUser)
            mobjCurrentUser = value
        End Set
    End Property

    Public Property Jobs() As CJobs
        Get
            Return mobjJobs
        End Get
        Set(value As CJobs)
            mobjJobs = value
        End Set
    End Property

    Public Property MainImagelist() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            mobjMainImageList = value

            btnBot.MainImageList = mobjMainImageList
            btnJob.MainImageList = mobjMainImageList
            btnSchedule.MainImageList = mobjMainImageList
        End Set
    End Property

    Public Property Redraw() As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
        End Set
    End Property

    Public WriteOnly Property Session As FOXSession.CMgrSession
        Set(value As FOXSession.CMgrSession)
            On Error GoTo Error_Handler

            '---Do nothing if null is returned.
            If value Is Nothing Then Exit Property

            mobjSession = value

            With mobjSession
                ' Assigning the WithEvents field hooks ThemeChanged on the new theme and unhooks
                ' it from the old one.
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
                mobjSchedules = .ScheduleItems
                mobjCurrentUser = .CurrentUser
                mobjJobs = .Jobs

                mobjDiag = .Diag
            End With

            btnBot.MainImageList = mobjMainImageList
            btnJob.MainImageList = mobjMainImageList
            btnSchedule.MainImageList = mobjMainImageList

            ApplyTheme()

            On Error Resume Next
            Exit Property

Error_Handler:
            MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

            Resume Next
        End Set
    End Property

    Public Property ShowFutureFeatures() As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            mblnShowFutureFeatures = value
        End Set
    End Property

    Public Property Theme() As CTheme
        Get
            Return mobjTheme
        End Get
        Set(objTheme As CTheme)
            mobjTheme = objTheme
            ApplyTheme()
        End Set
    End Property

    Public Property Schedules() As CScheduleItems
        Get
            Return mobjSchedules
        End Get
        Set(value As CScheduleItems)
            mobjSchedules = value
        End Set
    End Property

    '==========================================
    '  MEMBER VARIABLES
    '==========================================

    '---Output console.
    Private mobjDiag As CDiag = Nothing

    '---This holds the main image list object.
    Private mobjMainImageList As ImageList = Nothing

    '---Theme object
    Private WithEvents mobjTheme As CTheme = Nothing

    '---Current user
    Private mobjCurrentUser As CUser = Nothing

    '---Session object.
    Private mobjSession As FOXSession.CMgrSession = Nothing

    '---Collection of existing Jobs.
    Private mobjJobs As CJobs

    '---Collection of existing Schedules.
    Private mobjSchedules As CScheduleItems

    '---Creating a reusable brush object.
    Private mobjBrush As New SolidBrush(Color.White)

    '---Object used to draw the title.
    Private mobjItemFont As Font = Nothing

    '---Object used to draw the report counts.
    Private mobjCountFont As Font = Nothing

    '---Rectangle which holds the add button hotspot.
    Private mrectAddHotspot As New Rectangle()

    '---Rectangle which holds the Bots sub menu hotspot.
    Private mrectBotsHotSpot As New Rectangle

    '---Rectangle which holds the Jobs sub menu hotspot.
    Private mrectJobsHotSpot As New Rectangle

    '---Rectangle which holds the Schedule items sub menu hotspot.
    Private mrectScheduleItemHotSpot As New Rectangle

    '---Flag which indicates when the screen should
    '   be blacked out or not.
    Private mblnBlackedOut As Boolean = False

    '---Inhibits the ability to scroll. Set to true when scrolling is active
    '   and set back to false when scrolling ends.
    Private mblnFullSpeedLock As Boolean = False

    '---Tells the control whether or not to redraw itself.
    Private mblnRedraw As Boolean = True

    '---Tells the control whether or not to show Views with 0 items.
    Private mblnShowEmptyViews As Boolean = False

    '---Tracks whether or not the "Add" button is hovered.
    Private mblnAddButtonHovered As Boolean = False

    '---Tracks whether or not the Bots item is hovered.
    Private mblnBotsHovered As Boolean = False

    '---Tracks whether or not the Jobs item is hovered.
    Private mblnJobsHovered As Boolean = False

    '---Tracks whether or not the Schedule item is hovered.
    Private mblnScheduleHovered As Boolean = False

    '---Holds the current view that the view center is displaying.
    Private mvenmCurrentView As genmViewCenterViewFTMgr = Nothing

    '---Holds the display mode (expanded or collapsed) for
    '   the project bar.
    Private mvenmCurrentDisplayMode As menmDisplayMode = menmDisplayMode.Collapsed

    Private mblnShowMore As Boolean = False

    '---Tells if we should show future features
    Private mblnShowFutureFeatures As Boolean = False

    '---TASKS: These hold the number of tasks in the currently
    '   opened code module.
    Private mintTaskCount As Integer = 0

    '---BUTTONS: These hold the number of buttons in the currently
    '   opened code module.
    Private mintButtonCount As Integer = 0

    '---CONSTANTS
    Private mintConstantsCount As Integer = 0

    '---Has data been loaded?
    Private mblnDataLoaded As Boolean = False

    '---EMAIL: These hold the number of email items in the currently
    '   opened code module.
    Private mintEmailCount As Integer = 0

    '---EMULATOR: These hold the number of emulator sections in the currently
    '   opened code module.
    Private mintEmulatorCount As Integer = 0

    '---EXCEL: These hold the number of excel items in the currently
    '   opened code module.
    Private mintExcelCount As Integer = 0

    '---FILE TEMPLATES: These hold the number of file templates in the currently
    '   opened code module.
    Private mintFileTemplateCount As Integer = 0

    '---FTP: These hold the number of ftp items in the currently
    '   opened code module.
    Private mintFtpCount As Integer = 0

    '---LIST: These hold the number of list items in the currently
    '   opened code module.
    Private mintListCount As Integer = 0

    '---PASSWORDS: These hold the number of passwords in the currently
    '   opened code module.
    Private mintPasswordCount As Integer = 0

    '---PDF: These hold the number of PDF items in the currently
    '   opened code module.
    Private mintPdfCount As Integer = 0

    '---VARIABLEs: These hold the number of variables in the currently
    '   opened code module.
    Private mintVariableCount As Integer = 0

    '---BOOKMARKS
    Private mintBookmarksCount As Integer = 0

    '---BREAKPOINTS
    Private mintBreakpointsCount As Integer = 0

    '===========================================
    ' CTOR
    '===========================================

    Public Sub New()
        On Error GoTo Error_Handler

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ResizeRedraw = True
        ' Double buffering avoids flicker from the repaint on every hover change. ResizeRedraw
        ' repaints the whole control because the drawn positions depend on its width.
        Me.DoubleBuffered = True


        With ucVerticalScrollbar
            ' The scrollbar stays hidden and disabled. Only its BlackedOut state is kept in step
            ' with this control.
            .Visible = False
            .Enabled = False
        End With


        pnlAdd.Visible = False

        ' These fonts belong to this control and are disposed in Dispose.
        mobjItemFont = New Font("Segoe UI", 9, FontStyle.Regular)
        mobjCountFont = New Font("Segoe UI", 8, FontStyle.Regular)

        With btnBot
            .TabStop = False
            .Text = "Bot"
            .IconAlignment = ccButton.genmButtonIconAlignment.Left
        End With

        With btnJob
            .TabStop = False
            .Text = "Job"
            .IconAlignment = ccButton.genmButtonIconAlignment.Left
        End With

        With btnSchedule
            .TabStop = False
            .Text = "Schedule Item"
            .IconAlignment = ccButton.genmButtonIconAlignment.Left
        End With

        ' Only the controls on the panel at this point are hooked. Dispose removes the same
        ' handlers.
        For Each objControl As Control In pnlAdd.Controls
            AddHandler objControl.MouseLeave, AddressOf pnlAdd_MouseLeave
        Next

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '==========================================
    ' EVENT HANDLERS
    '==========================================

    Private Sub ucProjectBar_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        On Error GoTo Error_Handler

        '---If we've lost focus and we're expanded then collapse.
        If mvenmCurrentDisplayMode <> menmDisplayMode.Collapsed Then
            ' Leaving the control while the add panel is open closes the panel.
            SetDisplayMode(menmDisplayMode.Collapsed)
        End If

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo Error_Handler

        ' The designer size is 328 wide. The bar always starts at the collapsed width, matching
        ' the initial Collapsed mode.
        Me.Width = mintPROJECTBAR_COLLAPSEDWIDTH

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_LostFocus(sender As Object, e As EventArgs) Handles MyBase.LostFocus
        On Error GoTo Error_Handler

        '---If a child control has focus, keep the focus on this control.
        If Me.ContainsFocus Then
            ' The bar collapses only once focus has left this control and all of its children.
            Me.Focus()

        Else
            If mvenmCurrentDisplayMode <> menmDisplayMode.Collapsed Then
                SetDisplayMode(menmDisplayMode.Collapsed)
            End If
        End If

        On Error Resume Next
        Exit Sub

Error_Handler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description, 0, genmTraceLineColor.Red, -1)
        End If

        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        On Error GoTo Error_Handler

        Dim objMouseEventArgs As MouseEventArgs = Nothing

        '---Bail if we're disabled, blacked out or the mouse is still inside.
        If Not Me.Enabled OrElse mblnBlackedOut OrElse Me.DisplayRectangle.Contains(PointToClient(MousePosition)) Then
            Exit Sub

        Else
            '---Since the mouse has left our boundary, simulate a mouse outside
            '   of the control for mouse move to cascade down to its children.
            '   This covers the issue where a mouse move no longer occurs
            '   because it has left our screen bounds.
            objMouseEventArgs = New MouseEventArgs(MouseButtons.None, 0, -1, -1, 0)
            ucProjectBar_MouseMove(Nothing, objMouseEventArgs)
        End If


        On Error Resume Next
        objMouseEventArgs = Nothing
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        On Error GoTo Error_Handler

        Dim blnCursorOnItem As Boolean = False
        Dim blnRepaint As Boolean = False

        ' Hover tracking stops while the control is disabled or blacked out, and the flags keep
        ' their last values.
        If Not Me.Enabled OrElse mblnBlackedOut Then Exit Sub
        '---Update the hover flags of the menu items.
        With e
            ' Or is used rather than OrElse, so every UpdateHoverFlag call runs and each item's
            ' flag is updated even after an earlier item reported a hit.
            blnCursorOnItem = blnCursorOnItem Or UpdateHoverFlag(mrectBotsHotSpot, .Location, mblnBotsHovered, blnRepaint)
            blnCursorOnItem = blnCursorOnItem Or UpdateHoverFlag(mrectJobsHotSpot, .Location, mblnJobsHovered, blnRepaint)
            If mblnShowFutureFeatures Then
                blnCursorOnItem = blnCursorOnItem Or UpdateHoverFlag(mrectScheduleItemHotSpot, .Location, mblnScheduleHovered, blnRepaint)
            End If
        End With


        '---Update Add button.
        If mrectAddHotspot <> Nothing AndAlso mrectAddHotspot.Contains(e.Location) Then
            blnCursorOnItem = True

            If mblnAddButtonHovered = False Then
                mblnAddButtonHovered = True
                blnRepaint = True
            End If

        ElseIf mblnAddButtonHovered = True Then
            mblnAddButtonHovered = False
            blnRepaint = True
        End If

        '---Update the mouse cursor (if we are over an item we must change it to a hand cursor).
        If blnCursorOnItem Then
            Cursor = Cursors.Hand
        Else
            Cursor = Cursors.Default

        End If

        '---Trigger redraw if any of the items were updated.
        If blnRepaint Then
            Me.Invalidate()
        End If


        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        Dim pntMouse As Point = New Point()

        On Error GoTo Error_Handler

        ' Clicks are ignored while the control is disabled or blacked out.
        If Not Me.Enabled OrElse mblnBlackedOut Then Exit Sub

        '---React to a left click on a menu item or on the add button.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            pntMouse = e.Location

            HandleViewClicked(mrectBotsHotSpot, pntMouse, genmViewCenterViewFTMgr.Bots)
            HandleViewClicked(mrectJobsHotSpot, pntMouse, genmViewCenterViewFTMgr.Jobs)
            If mblnShowFutureFeatures Then
                HandleViewClicked(mrectScheduleItemHotSpot, pntMouse, genmViewCenterViewFTMgr.ScheduleItems)
            End If


            '---Check "Add" button click.
            If (mrectAddHotspot <> Nothing) AndAlso (mrectAddHotspot.Contains(e.Location)) Then
                HandleAddButtonClicked()
            End If


        End If


        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub ucProjectBar_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo Error_Handler

        ' Resize fires on the width change made by SetDisplayMode, so the add panel is laid out
        ' again each time it is shown or hidden.
        Call RefreshAddItemLayout()

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '==========================================
    ' EXTERNAL API METHODS
    '==========================================

    '---This procedure lets external callers change the view, and causes the
    '   panel to redraw with the correct highlight for the correct menu.
    Public Sub SwitchView(ByVal venmNewView As genmViewCenterViewFTMgr)
        On Error GoTo Error_Handler

        '---Do nothing if we are already on the desired view.
        If mvenmCurrentView = venmNewView Then Exit Sub

        mvenmCurrentView = venmNewView

        Me.Invalidate()

        ' This is raised after Invalidate, so the new highlight is already queued when the host
        ' reacts.
        RaiseEvent ViewChanged(mvenmCurrentView)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '==========================================
    ' OVERRIDES
    '==========================================

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        On Error GoTo Error_Handler

        '---Holds running total of Y offset as we paint
        '   each item.
        Dim intRequiredControlHeight As Integer = 0
        Dim intRequiredControlWidth As Integer = 0
        Dim intHeightSoFar As Integer = mintHEADER_HEIGHT
        Dim intWidthSoFar As Integer = 0
        Dim objImage As Image = Nothing

        '---Do not draw if we are told we can not redraw.
        If mblnRedraw = False Then
            On Error GoTo 0
            Exit Sub
        End If

        MyBase.OnPaint(e)

        Dim objGraphics As Graphics = e.Graphics
        With objGraphics
            '---Set this to High Speeed so its more responsive to the buttons being hovered over.
            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

            Dim intYPosition As Integer = 0
            Dim intXPosition As Integer = 0
            Dim intDisplayWidth As Integer

            With Me.ClientSize
                intRequiredControlHeight = .Height
                intRequiredControlWidth = mintPROJECTBAR_COLLAPSEDWIDTH
            End With

            intDisplayWidth = 0
            If mvenmCurrentDisplayMode = menmDisplayMode.Expanded Then
                ' When expanded, the original 125-pixel strip sits 185 pixels in from the left, at
                ' the same screen position it had while collapsed. The left 185 pixels hold the
                ' add panel.
                intDisplayWidth = 185
            End If

            '---Fall back to black if the Theme is nothing.
            If mobjTheme Is Nothing Then
                mobjBrush.Color = Color.Black
            Else
                mobjBrush.Color = mobjTheme.SideBarBackcolor
            End If

            .FillRectangle(mobjBrush, Me.ClientRectangle)


            '---Draw the header first.
            mobjBrush.Color = mobjTheme.PrimaryHeaderBackcolor
            .FillRectangle(mobjBrush, intDisplayWidth, 0, intRequiredControlWidth, mintHEADER_HEIGHT)

            intHeightSoFar = mintHEADER_HEIGHT

            '---Draw the "Manage" header.
            mobjBrush.Color = Color.White
            Dim objManageFont As Font = New Font("Segoe UI", 10)
            .DrawString("Manage", objManageFont, mobjBrush, intDisplayWidth + 7, 6)
            objManageFont.Dispose()

            '---Draw the add items hotspot rectangle.
            mrectAddHotspot = New Rectangle(intDisplayWidth, mintHEADER_HEIGHT, intRequiredControlWidth, 52)

            '---Highlights the add hotspot when it is hovered.
            If mblnAddButtonHovered Then
                mobjBrush.Color = mobjTheme.SideBarItemBackcolor_InactiveHover
                .FillRectangle(mobjBrush, mrectAddHotspot)
            End If

            '---Draw Plus.
            intHeightSoFar = mrectAddHotspot.Bottom
            mobjBrush.Color = mobjTheme.LabelForecolor

            Dim intPlusSize As Integer = 18
            Dim intThickness As Integer = 2

            If True Then
                ' The plus is centred in the 125 by 52 add hotspot. For the horizontal bar, the x
                ' offset is CInt(107 / 2) = 54 and y is 30 + 25 = 55. For the vertical bar, the x
                ' offset is CInt(123 / 2) = 62 and y is 30 + 17 = 47. CInt rounds halves to even.
                .FillRectangle(mobjBrush,
                                intDisplayWidth + CInt((mrectAddHotspot.Width - intPlusSize) / 2),
                                mintHEADER_HEIGHT + CInt((mrectAddHotspot.Height - intThickness) / 2),
                                intPlusSize,
                                intThickness)
                .FillRectangle(mobjBrush,
                               intDisplayWidth + CInt((mrectAddHotspot.Width - intThickness) / 2),
                               mintHEADER_HEIGHT + CInt((mrectAddHotspot.Height - intPlusSize) / 2),
                                intThickness,
                                intPlusSize)
            End If

            '---Draws a line between the collapsed and expanded areas.
            mobjBrush.Color = mobjTheme.SideBarLineColor
            .FillRectangle(mobjBrush, intDisplayWidth, intHeightSoFar, intRequiredControlWidth, 2)
            intHeightSoFar += 2


            ' The Bots and Jobs counts are read straight from the session and the job list, so
            ' Session must be set before the control paints.
            DrawMenuItem(objGraphics,
                         mrectBotsHotSpot,
                         "Bots",
                         genmViewCenterViewFTMgr.Bots,
                         mblnBotsHovered,
                         menmShowCountStyle.Count,
                         mobjSession.Bots.Count,
                         True,
                         29,
                         intHeightSoFar)

            DrawMenuItem(objGraphics,
                         mrectJobsHotSpot,
                         "Jobs",
                         genmViewCenterViewFTMgr.Jobs,
                         mblnJobsHovered,
                         menmShowCountStyle.Count,
                         mobjJobs.Count,
                         True,
                         29,
                         intHeightSoFar)

            If mblnShowFutureFeatures Then
                Dim strButtonScheduleTitle As String = String.Empty

                With btnSchedule
                    .Visible = True
                    .Enabled = True
                    .Cursor = Cursors.Hand
                End With

                ' The schedule title comes from the English language table and depends on the
                ' user's experience level.
                If mobjCurrentUser.FTOPrefVal(genmFTO.ExperienceLevel) = genmExperienceLevel.Beginner Then
                    strButtonScheduleTitle = mobjSession.Lang("CONTROL_PROJECTBAR_SCHEDULEITEM_BUTTON_BEGINNER", genmLanguage.English)
                Else
                    strButtonScheduleTitle = mobjSession.Lang("CONTROL_PROJECTBAR_SCHEDULEITEM_BUTTON_EXPERT", genmLanguage.English)
                End If

                DrawMenuItem(objGraphics,
                             mrectScheduleItemHotSpot,
                             strButtonScheduleTitle,
                             genmViewCenterViewFTMgr.ScheduleItems,
                             mblnScheduleHovered,
                             menmShowCountStyle.Count,
                             If(mobjSchedules IsNot Nothing, mobjSchedules.Count, 0),
                             True,
                             29,
                             intHeightSoFar)
            Else
                With btnSchedule
                    .Visible = False
                    .Enabled = False
                    .Cursor = Cursors.Default
                End With

                ' With future features off, the schedule view cannot stay selected. This switch
                ' raises ViewChanged from inside painting and invalidates, so one more paint
                ' follows.
                If mvenmCurrentView = genmViewCenterViewFTMgr.ScheduleItems Then
                    SwitchView(genmViewCenterViewFTMgr.Jobs)
                End If
            End If

            '---When the control is disabled, dim it out by drawing a semi-transparent black box.
            If Not Me.Enabled Then
                mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)
                ' The dimmed area skips the 2-pixel separator above Bots. The first box runs from
                ' the header down to the line, and the second from the top of Bots to the bottom.
                ' With Bots at 84 that is 30-82, then 84 to the bottom.
                .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, intRequiredControlWidth, mrectBotsHotSpot.Top - 2 - mintHEADER_HEIGHT)
                .FillRectangle(mobjBrush, 0, mrectBotsHotSpot.Top, intRequiredControlWidth, intRequiredControlHeight - mrectBotsHotSpot.Top)
            End If


            '---BLACKOUT
            If mblnBlackedOut Then
                ' This is drawn after everything else so the blackout covers the header, the items
                ' and the counts.
                mobjBrush.Color = mobjTheme.BlackoutColor
                .FillRectangle(mobjBrush, Me.ClientRectangle)
            End If

            '---When we're expanded, only draw the project bar and don't draw off the
            '   parent of the ProjectBar.
            If mvenmCurrentDisplayMode = menmDisplayMode.Expanded Then

                '---Dont draw off our parent
                .ExcludeClip(New Rectangle(intDisplayWidth, 0, mintPROJECTBAR_COLLAPSEDWIDTH, Me.ClientSize.Height))
                '---Make the whole thing the same color as the workspace back color (handles areas
                '   of the project bar that don't get painted by child projectbar controls.

                mobjBrush.Color = mobjTheme.WorkspaceBackcolor
                ' With the strip excluded from the clip, this fill only paints the left 185-pixel
                ' add area. The strip drawn above stays intact until ResetClip.
                .FillRectangle(mobjBrush, Me.ClientRectangle)


                ' Draw the "Add" header over the background
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
                ' The "Add" header covers the 185-pixel add area, matching the panel below it.
                .FillRectangle(mobjBrush, 0, 0, 185, mintHEADER_HEIGHT)

                mobjBrush.Color = mobjTheme.SecondaryHeaderButtonForecolor

                Dim objFont As Font = New Font("Segoe UI", 10, FontStyle.Regular)
                Dim objSize As SizeF
                Dim strText As String = "Add"

                objSize = .MeasureString(strText, objFont)
                ' The text is centred vertically in the 30-pixel header. A string 18 pixels high
                ' starts at (30 - 18) / 2 = 6.
                .DrawString(strText, objFont, mobjBrush, 8, CInt((mintHEADER_HEIGHT - CInt(objSize.Height)) / 2))
                objFont.Dispose()

                .ResetClip()
            End If
        End With

        On Error Resume Next
        If objImage IsNot Nothing Then
            objImage.Dispose()
            objImage = Nothing
        End If
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '====================================
    '  MEMBER PROCEDURES
    '====================================

    '---This procedure applies the theme object to the attached UI
    '   controls.
    Private Sub ApplyTheme()
        Dim strMessage As String = String.Empty
        Dim colUserControlBackcolor As Color
        Dim colPanelBackColor_MouseDown As Color
        Dim colPanelBackColor_MouseOver As Color
        Dim colPanelFontColor_Enabled As Color

        On Error GoTo Error_Handler

        If mobjTheme Is Nothing Then
            On Error GoTo 0
            Exit Sub
        End If

        If mobjTheme IsNot Nothing AndAlso mobjTheme.IsThemeDark Then
        End If

        With mobjTheme
            colUserControlBackcolor = .WorkspaceBackcolor
            colPanelBackColor_MouseDown = .WorkspaceItemBackcolor_MouseDown
            colPanelBackColor_MouseOver = .WorkspaceItemBackcolor_MouseOver
            colPanelFontColor_Enabled = .TextboxForecolor_Enabled
        End With

        pnlAdd.BackColor = colUserControlBackcolor

        With btnBot
            .BackColor = colUserControlBackcolor
            .BackcolorDown = colPanelBackColor_MouseDown
            .BackcolorHovered = colPanelBackColor_MouseOver
            .ForeColor = colPanelFontColor_Enabled
        End With

        With btnJob
            .BackColor = colUserControlBackcolor
            .BackcolorDown = colPanelBackColor_MouseDown
            .BackcolorHovered = colPanelBackColor_MouseOver
            .ForeColor = colPanelFontColor_Enabled
        End With

        With btnSchedule
            .BackColor = colUserControlBackcolor
            .BackcolorDown = colPanelBackColor_MouseDown
            .BackcolorHovered = colPanelBackColor_MouseOver
            .ForeColor = colPanelFontColor_Enabled
        End With

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '---This draws one of the menu items (Bots, Jobs, Schedule items).
    '
    '   blnHoverFlag - True when the mouse is over the menu item.
    Private Sub DrawMenuItem(ByRef objGraphics As Graphics,
                             ByRef rectMenuItem As Rectangle,
                             strItemText As String,
                             venmAssociatedView As genmViewCenterViewFTMgr,
                             ByRef blnHoverFlag As Boolean,
                             venmShowCountStyle As menmShowCountStyle,
                             ByRef intItemCount As Integer,
                             ByVal blnForceVisible As Boolean,
                             ByVal intItemHeight As Integer,
                             ByRef intHeightSoFar As Integer)

        '---Local Variables
        Dim intDisplayWidth As Integer = 0
        Dim intDisplayHeight As Integer = 0
        Dim intDisplayTop As Integer = 0
        Dim intDisplayLeft As Integer = 0
        Dim intProjectBarWidth As Integer = 0
        Dim rectCountBox As New Rectangle()
        Dim strCount As String = String.Empty
        Dim sizeString As New SizeF()
        Dim strCheckmarkImagelistLocation As String = String.Empty
        Dim objImage As Image = Nothing

        On Error GoTo Error_Handler

        If objGraphics Is Nothing Then
            Exit Sub
        End If


        '---Center the item within the control.
        With objGraphics
            ' All three calls in OnPaint pass blnForceVisible as True, so items are drawn even
            ' with a count of zero.
            If Not mblnShowEmptyViews AndAlso
               blnForceVisible = False AndAlso intItemCount <= 0 Then
                ' Resetting to an empty rectangle marks the item as absent. UpdateHoverFlag and
                ' HandleViewClicked compare against Nothing and skip it.
                rectMenuItem = Nothing
                Exit Sub
            End If


            '---Get the width and height parameters.
            With Me.ClientSize
                intProjectBarWidth = .Width
            End With

            ' Determine whether the panel is expanded
            intDisplayLeft = 0
            If mvenmCurrentDisplayMode = menmDisplayMode.Expanded Then

                ' This uses the same 185 offset as OnPaint so the hotspots line up with the strip
                ' drawn there. Their width stays at the collapsed width rather than the wider
                ' client width.
                intDisplayLeft = 185
                intProjectBarWidth = mintPROJECTBAR_COLLAPSEDWIDTH

            End If


            '---Create hot spot.
            rectMenuItem = New Rectangle(intDisplayLeft, intHeightSoFar, intProjectBarWidth, intItemHeight)

            '---Background
            If mvenmCurrentView = venmAssociatedView Then
                ' The selected colour wins over hover, so hovering the current view does not
                ' change its look.
                mobjBrush.Color = mobjTheme.SideBarItemBackcolor_Selected

            ElseIf blnHoverFlag Then
                '---For the expanded ProjectBar Views the hover view
                '   selection color should match that of when the top ProjectBar icon is highlighted.
                If mvenmCurrentView = genmViewCenterViewFTMgr.Functions Then
                    mobjBrush.Color = mobjTheme.SideBarItemBackcolor_Selected
                Else
                    mobjBrush.Color = mobjTheme.SideBarItemBackcolor_InactiveHover
                End If

            Else
                ' A transparent fill leaves the sidebar background from OnPaint showing through.
                mobjBrush.Color = Color.Transparent
            End If

            .FillRectangle(mobjBrush, rectMenuItem)

            ' Draws the item text
            mobjBrush.Color = mobjTheme.SideBarForecolor_Enabled

            ' The item text sits 8 pixels in and 6 pixels down inside the item.
            .DrawString(strItemText, mobjItemFont, mobjBrush, rectMenuItem.Left + 8, rectMenuItem.Top + 6)

            ' The running Y passed ByRef lets the items stack. Example: the 30-pixel header plus
            ' the 52-pixel add area is 82, and the 2-pixel line makes 84. At height 29, Bots spans
            ' 84-113, Jobs 113-142 and Schedule 142-171.
            intHeightSoFar = rectMenuItem.Bottom

            '---Draws the count area.
            If Me.Enabled Then
                Select Case venmShowCountStyle
                    Case menmShowCountStyle.Count, menmShowCountStyle.Checkmark
                        ' The count box is 32 pixels wide, flush with the item's right edge, and
                        ' as tall as the item.
                        intDisplayWidth = 32
                        intDisplayHeight = 32 - 2 - 2

                        intDisplayTop = 0
                        intDisplayLeft = rectMenuItem.Right - intDisplayWidth - 0

                        rectCountBox = New Rectangle(intDisplayLeft, rectMenuItem.Top + intDisplayTop, intDisplayWidth, rectMenuItem.Height - intDisplayTop)

                        If mvenmCurrentView = venmAssociatedView Then
                            mobjBrush.Color = mobjTheme.ProjectBarCountBoxBackcolor_Selected
                        Else
                            mobjBrush.Color = mobjTheme.ProjectBarCountBoxBackcolor_Unselected
                        End If

                        .FillRectangle(mobjBrush, rectCountBox)
                End Select
            End If

            '---Draws the count in the CountBox
            If Me.Enabled Then
                If venmShowCountStyle = menmShowCountStyle.Count Then
                    ' Counts above 999 are shown as "999+" so the text fits in the 32-pixel count
                    ' box.
                    If intItemCount <= 999 Then
                        strCount = intItemCount.ToString
                    Else
                        strCount = "999+"
                    End If

                    mobjBrush.Color = mobjTheme.SideBarForecolor_Enabled
                    sizeString = .MeasureString(strCount, mobjCountFont)

                    ' The text is centred in the box, with the vertical position rounded up and
                    ' one pixel added. Example: a box 29 high and text 13 high give (29 - 13) / 2
                    ' = 8, plus 1 is 9 below the top.
                    .DrawString(strCount,
                            mobjCountFont,
                            mobjBrush,
                            rectCountBox.Left + CInt((rectCountBox.Width - sizeString.Width) / 2),
                            rectCountBox.Top + CInt(Math.Ceiling((rectCountBox.Height - sizeString.Height) / 2)) + 1)
                End If
            End If

            '---Draw in the checkmark image in the CountBox for the Jobs item.
            If Me.Enabled Then
                ' The checkmark is drawn only for the Jobs item and only once data has loaded.
                If venmShowCountStyle = menmShowCountStyle.Checkmark AndAlso
                   venmAssociatedView = genmViewCenterViewFTMgr.Jobs AndAlso
                   mblnDataLoaded Then
                    ' The light theme uses the dark checkmark and the dark theme uses the light
                    ' one, for contrast.
                    If mobjTheme.IsThemeDark = False Then
                        strCheckmarkImagelistLocation = "CHECK_DARK"
                    Else
                        strCheckmarkImagelistLocation = "CHECK_LIGHT"
                    End If

                    With mobjMainImageList
                        objImage = .Images.Item(strCheckmarkImagelistLocation)

                        .Draw(objGraphics,
                              rectCountBox.Left + CInt(((rectCountBox.Width - objImage.Width) / 2)),
                              rectCountBox.Top + CInt(((rectCountBox.Height - objImage.Height) / 2)),
                              .Images.IndexOfKey(strCheckmarkImagelistLocation))
                    End With
                End If
            End If


        End With

        On Error Resume Next
        rectCountBox = New Rectangle()

        If objImage IsNot Nothing Then
            objImage.Dispose()
            objImage = Nothing
        End If
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub HandleAddButtonClicked()
        On Error GoTo Error_Handler

        '---Set focus to the ProjectBar
        If Me.Enabled Then Me.Focus()

        ' The add button toggles between the two display modes.
        If mvenmCurrentDisplayMode = menmDisplayMode.Collapsed Then
            SetDisplayMode(menmDisplayMode.Expanded)
        Else
            SetDisplayMode(menmDisplayMode.Collapsed)
        End If

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

    Private Sub HandleAddRequest(venmItemToAdd As genmViewCenterViewFTMgr)
        On Error GoTo Error_Handler

        '---Collapse before prompting the user.
        SetDisplayMode(menmDisplayMode.Collapsed)

        ' Repainting the form synchronously puts the collapsed bar on screen before the
        ' PromptUserToAddItem handlers run. If there is no parent form, the error is logged and
        ' the event is still raised.
        Me.ParentForm.Refresh()

        RaiseEvent PromptUserToAddItem(venmItemToAdd)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub HandleViewClicked(rectMenuItem As System.Drawing.Rectangle,
                                  pntMouse As Point,
                                  venmAssociatedView As genmViewCenterViewFTMgr)
        On Error GoTo Error_Handler

        If rectMenuItem = Nothing Then
            On Error GoTo 0
            Exit Sub
        End If

        If rectMenuItem.Contains(pntMouse) Then
            SwitchView(venmAssociatedView)

            ' Choosing a view from the expanded bar also closes the add panel.
            If mvenmCurrentDisplayMode <> menmDisplayMode.Collapsed Then
                SetDisplayMode(menmDisplayMode.Collapsed)
            End If
        End If


        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '---This procedure tells the control/screen to transition from
    '   one state (collapsed vs expanded) to the other.
    Private Sub SetDisplayMode(venmDisplayMode As menmDisplayMode)
        On Error GoTo Error_Handler

        '---Bail if we're already in the desired state.
        If mvenmCurrentDisplayMode = venmDisplayMode Then
            On Error GoTo 0
            Exit Sub
        End If

        mvenmCurrentDisplayMode = venmDisplayMode

        '---Each case handles any additional modes of display, one per operating
        '   mode.
        Select Case venmDisplayMode
            Case menmDisplayMode.Expanded
                ' Expanded width 310 minus collapsed width 125 is 185, so moving left by 185 keeps
                ' the right edge fixed and the extra width opens to the left. Example: X = 500
                ' with width 125 ends at 625; expanded, X = 315 with width 310 still ends at 625.
                Me.SetBounds(Me.Location.X - 185, Me.Location.Y, mintPROJECTBAR_EXPANDEDWIDTH, Me.Height)
                ' Blackout events are raised only while this control is not itself blacked out.
                If mblnBlackedOut = False Then
                    RaiseEvent StartBlackout()
                End If

                pnlAdd.Visible = True

            Case Else
                ' Moving right by 185 undoes the expand shift exactly, so expand and collapse must
                ' always come in pairs.
                Me.SetBounds(Me.Location.X + 185, Me.Location.Y, mintPROJECTBAR_COLLAPSEDWIDTH, Me.Height)
                If mblnBlackedOut = False Then
                    RaiseEvent StopBlackOut()
                End If
                pnlAdd.Visible = False
                ' The show-more flag is reset on every collapse.
                mblnShowMore = False
        End Select

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '---Refreshes the layout of the "Add item" area in the ProjectBar.
    Private Sub RefreshAddItemLayout()
        Dim intTop As Integer = 0

        On Error GoTo Error_Handler

        ' Layout waits until a user is known, and the designer positions stay until then.
        If mobjCurrentUser Is Nothing Then
            On Error GoTo 0
            Exit Sub
        End If

        intTop = 0

        Dim enmExperienceLevel As genmExperienceLevel = mobjCurrentUser.FTOPref(genmFTO.ExperienceLevel).Value
        Dim blnFilterBuiltIn As Boolean = mobjCurrentUser.FTOPrefVal(genmFTO.FilterBuiltInTokens)

        With pnlAdd
            ' The add panel fills the 185-pixel area to the left of the strip, under the 30-pixel
            ' header.
            .SetBounds(0, mintHEADER_HEIGHT, 185, Me.Height - mintHEADER_HEIGHT)

            '---Layout the Bot item.
            With btnBot
                .Enabled = True
                .Visible = True
                ' The buttons stack at 36 pixels each: Bot 0-36, Job 36-72, Schedule 72-108. Each
                ' one spans the panel's full client width.
                .SetBounds(0, intTop, pnlAdd.ClientSize.Width, mintITEM_HEIGHT)
                intTop += mintITEM_HEIGHT
            End With

            '---Layout the Job item.
            With btnJob
                .Enabled = True
                .Visible = True
                .SetBounds(0, intTop, pnlAdd.ClientSize.Width, mintITEM_HEIGHT)
                intTop += mintITEM_HEIGHT
            End With

            '---Layout the Schedule item.
            With btnSchedule
                .Enabled = True
                .Visible = True
                .SetBounds(0, intTop, pnlAdd.ClientSize.Width, mintITEM_HEIGHT)
                intTop += mintITEM_HEIGHT
            End With

        End With

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '---This procedure handles the hover flags within the side menu.
    Private Function UpdateHoverFlag(ByVal rectMenuItem As Rectangle, ByVal pntMouseLoc As Point, ByRef blnMenuItemHoverFlag As Boolean, ByRef blnRepaint As Boolean) As Boolean
        Dim blnCursorOnItem As Boolean = False

        On Error GoTo Error_Handler

        If rectMenuItem = Nothing Then
            On Error GoTo 0
            Exit Function

        Else
            ' Rectangle.Contains excludes the right and bottom edges, so the boundary row between
            ' two stacked items belongs only to the lower one.
            blnCursorOnItem = rectMenuItem.Contains(pntMouseLoc)

            '---Update Hover flag
            If blnMenuItemHoverFlag <> blnCursorOnItem Then
                blnMenuItemHoverFlag = blnCursorOnItem
                blnRepaint = True
            End If
        End If

        On Error Resume Next
        ' An empty hotspot returns False and leaves the hover flag unchanged.
        UpdateHoverFlag = blnCursorOnItem
        Exit Function

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Function

    '---Event handler.
    Private Sub btnBot_Click(sender As Object, e As EventArgs) Handles btnBot.Click
        On Error GoTo Error_Handler

        HandleAddRequest(genmViewCenterViewFTMgr.Bots)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub btnJob_Click(sender As Object, e As EventArgs) Handles btnJob.Click
        On Error GoTo Error_Handler

        HandleAddRequest(genmViewCenterViewFTMgr.Jobs)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub btnTrigger_Click(sender As Object, e As EventArgs) Handles btnSchedule.Click
        On Error GoTo Error_Handler

        HandleAddRequest(genmViewCenterViewFTMgr.ScheduleItems)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    Private Sub pnlAdd_MouseLeave(sender As Object, e As EventArgs) Handles pnlAdd.MouseLeave
        On Error GoTo Error_Handler

        ' This handler is also attached to each child of the add panel in New, so leaving a button
        ' runs the same inside-bounds check in ucProjectBar_MouseLeave.
        Me.OnMouseLeave(e)

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

    '==========================================
    ' MEMBER EVENTS
    '==========================================

    '---Applies the current theme to the UI objects.
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo Error_Handler

        ' The new colours are pushed to the buttons and the strip is repainted, because OnPaint
        ' reads the theme directly.
        ApplyTheme()
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

Error_Handler:
        MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Sub

End Class
End Namespace
