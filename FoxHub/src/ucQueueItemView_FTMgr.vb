' A user control that shows one queue item in three areas: a hand-painted two-band header, a left
' info panel, and a bot-tile area on the right. The header holds a clickable running breadcrumb, a
' '>' separator and the job name. The info panel holds a status button, labelled values, a
' progress bar and add-bot and edit-job buttons. Callers set Session, Theme and MainImageList and
' then pass an item through QueueItem or SetQueueItem; that setter rebuilds the tiles and fills
' the panel through SetQueueItemInfo, which a one-second timer repeats while the control is
' visible. Presses are hit-tested against stored rectangles and raised as events for the parent,
' and most routines log errors through MyPrintErr and resume at the next statement.
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXSession
Imports FOXThemes
Imports DraroRa


''' <summary>
''' Paint and mouse handling share state through the hover flags and hotspot rectangles below:
''' OnPaint rebuilds the running-button hotspot on every paint, and MouseMove and MouseDown test the
''' pointer against it.
''' </summary>
Public Class ucQueueItemView_FTMgr
    ' Constant layout values
    Const mintHEADER_HEIGHT As Integer = 41
    ''' <summary>
    ''' The control paints two bands of this height, so the left panel and the tiles both start at 2
    ''' * 41 = 82.
    ''' </summary>
    Const mintLEFT_PANEL_WIDTH As Integer = 280
    ''' <summary>
    ''' The status, add-bot and edit-job buttons all share this width and are placed at Left = 16,
    ''' which leaves equal margins in the panel.
    ''' </summary>
    Const mintLP_INFO_BUTTON_WIDTH As Integer = 248 ' 280 - 2 * 16
    Const mintLP_INFO_BUTTON_HEIGHT As Integer = 43
    Const mintLP_VALUE_WIDTH_SHORT As Integer = 70
    Const mintLP_VALUE_WIDTH As Integer = 150
    Const mintLP_LABEL_WIDTH As Integer = 70
    ''' <summary>
    ''' The constructor uses this value as the distance of the add-bot button above the panel's
    ''' bottom edge.
    ''' </summary>
    Const mintLP_LARGER_LABEL_WIDTH As Integer = 100
    Const mintLP_LABEL_HEIGHT As Integer = 20
    ''' <summary>
    ''' Vertical step between info rows. With the first row at 92, the rows sit at 92, 126, 160,
    ''' 194, 228, 262 and 296.
    ''' </summary>
    Const mintLP_LABEL_ROW_GAP As Integer = 34
    ''' <summary>
    ''' Left inset of every info label. OnPaint also reuses it as the gap on each side of the '&gt;'
    ''' separator.
    ''' </summary>
    Const mintLP_LABEL_LEFT_INDENT As Integer = 32
    ''' <summary>
    ''' Value columns start at 32 + 70 + 13 = 115 pixels from the panel's left edge.
    ''' </summary>
    Const mintLP_GAP_BEFORE_VALUE As Integer = 13
    Const mintLP_PROGRESS_BAR_WIDTH As Integer = 85
    Const mintLP_PROGRESS_BAR_HEIGHT As Integer = 16


    ''' <summary>
    ''' The error handlers use this only when it is set and tracing is on. The Session setter
    ''' overwrites it with the session's Diag, so a value set through Diag survives only if it is
    ''' assigned after Session.
    ''' </summary>
    Private WithEvents mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' Declared WithEvents so that ThemeChanged reaches mobjTheme_ThemeChanged. Assigning a new
    ''' theme through the Theme property moves the subscription to that theme.
    ''' </summary>
    Private WithEvents mobjTheme As CTheme = Nothing
    ''' <summary>
    ''' One brush is reused for every fill and text draw in OnPaint. Its Color is set before each
    ''' use, so any new drawing step must set it first.
    ''' </summary>
    Private mobjBrush As New SolidBrush(System.Drawing.Color.White)
    Private mobjSession As CMgrSession = Nothing
    ''' <summary>
    ''' Taken from the session whenever a non-Nothing Session is assigned.
    ''' </summary>
    Private mobjMgrConfig As CMgrConfig = Nothing

    ' Running button info
    Private mrectRunningButtonHotSpot As New Rectangle
    ''' <summary>
    ''' MouseMove sets this while the pointer is inside mrectRunningButtonHotSpot, and MouseLeave
    ''' clears it. OnPaint reads it to choose the hotspot fill.
    ''' </summary>
    Private mblnRunningButtonHovered As Boolean = False

    ' Sub-view header buttons
    Private mblnGridViewHovered As Boolean = False
    Private mblnLargeBotViewHovered As Boolean = False
    Private mblnSmallBotViewHovered As Boolean = False
    ''' <summary>
    ''' MouseMove and MouseDown read these three hotspots; a press inside one switches the bot-tile
    ''' size.
    ''' </summary>
    Private mrectGridViewHotspot As New Rectangle
    Private mrectLargeBotTileHotspot As New Rectangle
    Private mrectSmallBotTileHotspot As New Rectangle

    ''' <summary>
    ''' The right-hand square of the status button, in the button's own coordinates and built in the
    ''' constructor. Only presses inside it raise QueueItemStatusChanged.
    ''' </summary>
    Private mrectInfoButtonStatus As New Rectangle
    ''' <summary>
    ''' Covers the whole add-bot button, 0,0 to 248x43. The edit-job handler tests against this same
    ''' rectangle, which fits that button because both buttons share one size.
    ''' </summary>
    Private mrectInfoButtonAddBot As New Rectangle

    ''' <summary>
    ''' Created and started in the Load handler; each tick refreshes the info panel.
    ''' </summary>
    Private WithEvents mobjTimer As Timer
    ''' <summary>
    ''' OnPaint draws nothing while this is False.
    ''' </summary>
    Private mblnRedraw As Boolean = True

    Private mblnBlackedOut As Boolean = False
    ''' <summary>
    ''' The CurrentMgrView setter repaints only when this value actually changes.
    ''' </summary>
    Private mvenmCurrentView As genmMgrView = genmMgrView.TileGrid ' Tile or List

    ' New values for FOXTech 15
    Private mblnShowFutureFeatures As Boolean = False
    Private mvenmExperienceLevel As genmExperienceLevel = genmExperienceLevel.Beginner
    ''' <summary>
    ''' The matching property setters raise these flags when their value changes; no code here
    ''' clears them.
    ''' </summary>
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False


    ''' <summary>
    ''' Set only through the QueueItem property, which ignores Nothing. OnPaint skips all drawing
    ''' while it is Nothing.
    ''' </summary>
    Private mobjQueueItem As CQueueItem = Nothing


    ''' <summary>
    ''' Lays out every child control with fixed pixel arithmetic from the constants. The left panel
    ''' and the tiles take their height from the control's height at construction time. The Resize
    ''' handler later moves the two lower buttons and stretches the tiles.
    ''' </summary>
    Public Sub New()

        Dim intTop As Integer = mintHEADER_HEIGHT
        Dim intIconWidth As Integer = 16
        Dim intIconHeight As Integer = 16
        Dim intGap As Integer = 16
        ' One font is shared by all info labels. It is not disposed here because the labels keep
        ' using it.
        Dim objFont As New Font("Segoe UI", 9)
        On Error GoTo ErrorHandler

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ResizeRedraw = True
        ' Double buffering together with ResizeRedraw repaints the custom header in full after
        ' each resize without flicker.
        Me.DoubleBuffered = True

        Dim intCurrentTop As Integer, intCurrentLeft As Integer

        With pnlLeftPanel
            ' The panel starts below both 41-pixel header bands, at y = 82.
            .SetBounds(0, intTop * 2, mintLEFT_PANEL_WIDTH, Me.Height - (intTop * 2)) ' sets height minus header
        End With

        ' Set control values
        intCurrentTop = 22

        With ccInfoButtonStatus
            .Top = intCurrentTop
            .Left = 16
            .Size = New Size(mintLP_INFO_BUTTON_WIDTH, mintLP_INFO_BUTTON_HEIGHT)
            ' For the 248x43 button this gives a 43x43 square starting at x = 248 - 43 = 205.
            mrectInfoButtonStatus = New Rectangle(.Width - .Height, 0, .Height, .Height)
        End With

        ' The first row's top is 22 + 43 + 27 = 92.
        intCurrentTop = ccInfoButtonStatus.Bottom + 27

        With lblTypeLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblTypeValue
            .Top = intCurrentTop
            ' Values line up at x = 32 + 70 + 13 = 115.
            .Left = lblTypeLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        With lblSourceLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With pnlSourceIcon
            .Width = intIconWidth
            .Height = intIconHeight
            .Top = intCurrentTop
            ' The type label has the same left edge and width as the source label, so its Right
            ' edge serves here. The icon starts the value column at 115, and its 16-pixel width
            ' pushes the source text to 115 + 16 + 5 = 136.
            .Left = lblTypeLabel.Right + mintLP_GAP_BEFORE_VALUE
        End With

        With lblSourceValue
            .Top = intCurrentTop
            .Left = pnlSourceIcon.Right + 5
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        ' Bots
        With lblBotsLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblBotsValue
            .Top = intCurrentTop
            .Left = lblBotsLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        ' Progress bar
        With lblProgressLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        'https://docs.microsoft.com/en-us/dotnet/api/system.windows.forms.progressbar?view=netframework-4.7.2

        With ccProgressBar1
            ' A range of 0 to 100 lets the value map straight to the percent shown beside the bar.
            ' SetQueueItemInfo overwrites the value on each refresh.
            .MinValue = 0
            .MaxValue = 100
            .Value = 100 ' set to full for now

            .Top = intCurrentTop
            ' The bar spans x 115 to 200, so the percent label starts at 205.
            .Left = lblProgressLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_PROGRESS_BAR_WIDTH, mintLP_PROGRESS_BAR_HEIGHT)
        End With

        ' Progress value - to right of the progress bar
        With lblProgressValue
            .Top = intCurrentTop
            .Left = ccProgressBar1.Right + 5
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        With lblEstimateLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblEstimateValue
            .Top = intCurrentTop
            .Left = lblEstimateLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        With lblDurationLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblDurationValue
            .Top = intCurrentTop
            .Left = lblDurationLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        With lblStartedLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblStartedValue
            .Top = intCurrentTop
            .Left = lblStartedLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With


        intCurrentTop = intCurrentTop + mintLP_LABEL_ROW_GAP

        With lblQueuedLabel
            .Top = intCurrentTop
            .Left = mintLP_LABEL_LEFT_INDENT
            .Size = New Size(mintLP_LABEL_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With
        With lblQueuedValue
            .Top = intCurrentTop
            .Left = lblQueuedLabel.Right + mintLP_GAP_BEFORE_VALUE
            .Size = New Size(mintLP_VALUE_WIDTH, mintLP_LABEL_HEIGHT)
            .Font = objFont
        End With

        ' Buttons
        intCurrentTop = pnlLeftPanel.Bottom - mintLP_LARGER_LABEL_WIDTH

        ' The add-bot button is placed 100 pixels above the panel's bottom, and the edit-job
        ' button one header height (41) lower. The Resize handler replaces both positions.
        With CcInfoButtonAddBot
            .Top = intCurrentTop
            .Left = 16
            .TextAlignment = ccInfoButton.genmButtonTextAlignment.Left
            .ButtonType = ccInfoButton.genmButtonType.Image
            .IconKey = "ADD_DARK"
            .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
            .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorHovered
            .ForeColor = Color.Black
            .Size = New Size(mintLP_INFO_BUTTON_WIDTH, mintLP_INFO_BUTTON_HEIGHT)
            ' A whole-button rectangle in button coordinates. Both the add-bot and the edit-job
            ' press handlers test against it.
            mrectInfoButtonAddBot = New Rectangle(0, 0, .Width, .Height)
        End With

        intCurrentTop = intCurrentTop + intTop

        With ccInfoButtonEditJob
            .Top = intCurrentTop
            .Left = 16
            .TextAlignment = ccInfoButton.genmButtonTextAlignment.Left
            .ButtonType = ccInfoButton.genmButtonType.Image
            .IconKey = "EDIT_DARK"
            .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
            .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorHovered
            .ForeColor = Color.Black
            .Size = New Size(mintLP_INFO_BUTTON_WIDTH, mintLP_INFO_BUTTON_HEIGHT)
        End With

        With UcBotTiles1
            ' The tiles fill everything right of the 280-pixel panel and below the two header
            ' bands, that is from x = 280 and y = 82.
            .SetBounds(mintLEFT_PANEL_WIDTH, intTop + mintHEADER_HEIGHT, Me.Width - mintLEFT_PANEL_WIDTH, Me.Height - (intTop + mintHEADER_HEIGHT)) ' sets remaining to the bot tiles
        End With

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next carries on with the layout after a failed statement, so one bad control does
        ' not stop the rest from being placed.
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the action buttons anchored to the bottom and the tiles sized to the control. Add-bot
    ''' goes 196 pixels above the client bottom and edit-job 43 + 30 = 73 pixels below it; a
    ''' 600-pixel client puts them at 404 and 477.
    ''' </summary>
    Private Sub ucQueueItemView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler
        Dim intTop As Integer, intHeight As Integer
        ' The panel is stretched to the full control height here, while its top stays at 82 from
        ' the constructor.
        pnlLeftPanel.Height = Me.Height

        intTop = Me.ClientSize.Height - 196

        CcInfoButtonAddBot.Top = intTop

        intTop = intTop + CcInfoButtonAddBot.Height + 30

        ccInfoButtonEditJob.Top = intTop

        With UcBotTiles1
            .Width = Me.Width - mintLEFT_PANEL_WIDTH
            ' 82 is the combined height of the two header bands above the tiles.
            .Height = Me.Height - 82
        End With
        ' Repaints the header, whose width follows the control.
        Me.Invalidate()
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Paints the two header bands by hand. The first band holds the running button, a '&gt;'
    ''' separator and the job name; the second repeats the job name in a larger font. The
    ''' running-button hotspot is rebuilt on every paint, so hit-testing always matches the last
    ''' drawn text width.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)


        Dim strString As String = String.Empty
        Dim strText As String = String.Empty
        Dim intLeft As Integer = 0
        Dim intTop As Integer = 0
        Dim intButtonLeft As Integer = 0
        Dim intButtonTop As Integer = 0
        Dim intIconWidth As Integer = 16

        Dim intIconHeight As Integer

        Dim intHotSpotWidth As Integer = 0
        Dim strMgrName As String = String.Empty
        Dim objGraphics As Graphics
        Dim strText2 As String = String.Empty

        Dim objSize As New Size
        Const intSMALL_GAP As Integer = 5
        ' Both fonts are created for each paint and disposed on both the early-exit path and the
        ' normal path.
        Dim objSmallFont As New Font("Segoe UI", 10)
        Dim objLargeFont As New Font("Segoe UI", 12)
        Dim intGridHeaderHeight As Integer = mintHEADER_HEIGHT
        Dim intTextTop As Integer = 0
        Dim intText2Left As Integer = 0
        Dim strText3 As String = String.Empty
        Dim intText3Left As Integer = 0
        Dim intIconGap As Integer = mintLP_LABEL_LEFT_INDENT
        Dim strFullJobName As String = String.Empty
        Dim intJobNameTop As Integer = 0
        Dim intJobNameLeft As Integer = 0
        On Error GoTo ErrorHandler

        objGraphics = e.Graphics

        ' Nothing is drawn until a queue item is set, because the job-name lookup needs its JobID.
        If Not mblnRedraw OrElse mobjQueueItem Is Nothing Then
            objSmallFont.Dispose()
            objLargeFont.Dispose()
            Exit Sub
        End If

        MyBase.OnPaint(e)


        Dim intWidth As Integer = Me.ClientRectangle.Width
        Dim intHeight As Integer = Me.ClientRectangle.Height
        Dim intMouseX As Integer = Me.PointToClient(MousePosition).X
        Dim intMouseY As Integer = Me.PointToClient(MousePosition).Y


        ' The job is looked up through the session by the item's JobID, so Session must be set
        ' before the first paint with an item.
        strFullJobName = mobjSession.Jobs.Job(mobjQueueItem.JobID).JobName


        With e.Graphics

            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            'Main background color
            mobjBrush.Color = Me.BackColor
            .FillRectangle(mobjBrush, Me.ClientRectangle)

            ' Header background
            If mobjTheme Is Nothing OrElse Not mobjTheme.DisplayBreadCrumbs Then
                ' With no theme, or a theme that hides breadcrumbs, the first band uses a fixed
                ' color.
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If
            ' The first band covers the full width and is 41 pixels tall from y = 0.
            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)


            ' Determine location of icon
            intButtonTop = intTop + ((intGridHeaderHeight - intIconWidth) / 2)
            ' intButtonTop is (41 - 16) / 2 = 12.5, which becomes 12 when stored as Integer and
            ' centers the 16-pixel icon. The text then starts at 12 * 2 + 16 = 40, leaving a
            ' 12-pixel gap on each side of the icon.
            intButtonLeft = (intButtonTop * 2) + intIconWidth

            strString = mobjSession.Lang("UC_QUEUEITEMVIEW_RUNNING_TEXT")
            ' The measured width sets the hotspot, which spans x 0 to 40 plus the text width over
            ' the whole band height. A press anywhere on the icon or the text therefore raises
            ' RunningButtonClicked.
            objSize = TextRenderer.MeasureText(strString, objSmallFont)

            ' Initialize hotspot,calculate and re-calculate the size
            mrectRunningButtonHotSpot = New Rectangle(intTop, intLeft, intButtonLeft + objSize.Width, intGridHeaderHeight)

            ' Draw hotspot highlight on mouse hover - use New custom colors for down and hovered
            If mblnRunningButtonHovered Then
                ' A hovered hotspot gets the theme's pressed header color; otherwise it gets the
                ' secondary header color, whatever the breadcrumb setting.
                mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorDown
                .FillRectangle(mobjBrush, mrectRunningButtonHotSpot)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
                .FillRectangle(mobjBrush, mrectRunningButtonHotSpot)
            End If

            ' Draw running icon
            mobjBrush.Color = Color.White

            With mobjMainImageList
                ' Choose icon based on state
                If mobjTheme.IsThemeDark Then
                    strText = "RUNNING_LIGHT"
                Else
                    strText = "RUNNING_LIGHT"
                End If

                If Not IsNothing(.Images.IndexOfKey(strText)) Then
                    ' The icon is drawn at (12,12), inside the hotspot's left padding.
                    .Draw(e.Graphics, intTop + intButtonTop, intLeft + intButtonTop, .Images.IndexOfKey(strText))
                End If

            End With
            ' Centers the text vertically in the band and lifts it one pixel. For example, a
            ' 19-pixel measured height gives (41 - 19) / 2 - 1 = 10.
            intTextTop = ((intGridHeaderHeight - objSize.Height) / 2) - 1

            .DrawString(strString, objSmallFont, mobjBrush, CType(intButtonLeft, Single), CType(intTextTop, Single))

            ' Restore the brush color
            mobjBrush.Color = Color.White

            ' The '>' separator sits 32 pixels after the running text, using the label indent as
            ' the gap.
            intText2Left = intButtonLeft + objSize.Width + intIconGap
            strString = ">"

            objSize = TextRenderer.MeasureText(strString, objSmallFont)

            .DrawString(strString, objSmallFont, mobjBrush, CType(intText2Left, Single), CType(intTextTop, Single))


            ' The job name follows the separator after the same 32-pixel gap.
            intText3Left = intText2Left + objSize.Width + intIconGap

            strString = mobjSession.Jobs.Job(mobjQueueItem.JobID).JobName
            .DrawString(strString, objSmallFont, mobjBrush, CType(intText3Left, Single), CType(intTextTop, Single))

            ' NEW - Add Job Name to GridView

            ' Fill the background
            mobjBrush.Color = mobjTheme.WorkspaceBackcolor

            ' The second band covers y 41 to 82, the strip between the breadcrumb row and the tile
            ' area.
            .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, Me.ClientSize.Width, mintHEADER_HEIGHT)

            ' The name is measured with the large font so it can be centered in the second band.
            objSize = TextRenderer.MeasureText(strFullJobName, objLargeFont)

            ' Restore the brush color
            If mobjTheme.IsThemeDark Then
                ' The text color follows the theme's dark flag so the name contrasts with the
                ' workspace fill.
                mobjBrush.Color = Color.White

            Else
                mobjBrush.Color = Color.Black
            End If


            ' For example, a 22-pixel text height gives 41 + (41 - 22) / 2 = 50.5, which is stored
            ' as 50.
            intJobNameTop = intGridHeaderHeight + ((intGridHeaderHeight - objSize.Height) / 2)
            ' The left edge aligns with the 12-pixel icon inset of the row above.
            intJobNameLeft = intButtonTop ' could be just intbuttonleft
            .DrawString(strFullJobName, objLargeFont, mobjBrush, CType(intJobNameLeft, Single), CType(intJobNameTop, Single))

        End With

        objSmallFont.Dispose()
        objLargeFont.Dispose()

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next carries on with the next drawing step, so one failing call still leaves the
        ' rest of the header drawn.
        Resume Next
    End Sub

    Public Property BlackedOut() As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(ByVal value As Boolean)
            mblnBlackedOut = value
        End Set
    End Property


    Public Property CurrentMgrView() As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(value As genmMgrView)
            ' Repaints only when the view actually changes.
            If value <> mvenmCurrentView Then
                mvenmCurrentView = value
                ' parent call subview
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the diagnostics object used by the error handlers. A later Session assignment replaces
    ''' it.
    ''' </summary>
    Public Overloads Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            On Error GoTo ErrorHandler
            mobjDiag = value
            On Error GoTo 0
            Exit Property

ErrorHandler:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    Public Property ExperienceLevel() As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(value As genmExperienceLevel)
            On Error GoTo ErrorHandler
            ' Comparing first keeps repeated assignments of the same value from raising the
            ' changed flag or repainting.
            If mvenmExperienceLevel <> value Then
                mvenmExperienceLevel = value
                mblnExperienceLevelChanged = True
                Me.Invalidate()
            End If
            On Error GoTo 0
            Exit Property

ErrorHandler:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' One image list is shared with the three info buttons and the tile view. It should be set
    ''' before a queue item or theme is applied, since SetSourceIcon and OnPaint read images from
    ''' it.
    ''' </summary>
    Public Overloads Property MainImageList() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(ByVal value As ImageList)

            mobjMainImageList = value

            ' Reads back through the property getter, which returns the value just stored.
            ccInfoButtonStatus.MainImageList = MainImageList
            CcInfoButtonAddBot.MainImageList = MainImageList
            ccInfoButtonEditJob.MainImageList = MainImageList
            UcBotTiles1.MainImageList = MainImageList
        End Set
    End Property

    ''' <summary>
    ''' Setting an item rebuilds the bot tiles and refreshes the info panel. Nothing is ignored, so
    ''' the previous item stays on screen.
    ''' </summary>
    Public Property QueueItem() As CQueueItem
        Get
            Return mobjQueueItem
        End Get
        Set(ByVal value As CQueueItem)
            On Error GoTo ErrorHandler
            If value Is Nothing Then Exit Property

            mobjQueueItem = value
            ' Session must be set first, because the job name comes from the session's job list.
            lblJobName.Text = mobjSession.Jobs.Job(mobjQueueItem.JobID).JobName


            UcBotTiles1.ClearBotTiles()
            ' Redraw is turned off while tiles are added. The tile view is refreshed once at the
            ' end through SetQueueItemInfo(True).
            UcBotTiles1.Redraw = False

            ' Tiles follow the order of BotIDs. An ID gets one tile for each entry in Bots with
            ' that BotID, and an ID absent from Bots gets none. For example, BotIDs {5, 9} with
            ' Bots holding only bot 9 adds a single tile, built from the session's bot 9.
            For Each intBotID As Integer In mobjQueueItem.BotIDs

                For Each objItem In mobjQueueItem.Bots.Values
                    If objItem.BotID = intBotID Then
                        Dim objBot As CBot = mobjSession.Bots.Bot(intBotID)
                        UcBotTiles1.AddBotTile(objBot)
                    End If
                Next
            Next
            ' True also switches the tiles to the small size and refreshes them after the loop.
            SetQueueItemInfo(True)

            ' The control becomes visible only once an item is set, which also lets the timer
            ' start refreshing it.
            Me.Visible = True
            Me.Invalidate()
            On Error GoTo 0
            Exit Property
ErrorHandler:

            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Pushes the session to the tile view and takes the session's Diag and MgrConfig. A Nothing
    ''' session is still passed on to the tiles but leaves the old Diag and MgrConfig in place.
    ''' </summary>
    Public Overloads Property Session() As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(ByVal value As CMgrSession)
            On Error GoTo ErrorHandler

            mobjSession = value
            UcBotTiles1.Session = mobjSession

            If Not mobjSession Is Nothing Then
                With mobjSession
                    mobjDiag = .Diag
                    mobjMgrConfig = .MgrConfig
                End With
            End If
            On Error GoTo 0
            Exit Property

ErrorHandler:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    Public Property ShowFutureFeatures() As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            On Error GoTo ErrorHandler
            If mblnShowFutureFeatures <> value Then
                mblnShowFutureFeatures = value
                mblnFutureFeatureChanged = True
                Me.Invalidate()
            End If
            On Error GoTo 0
            Exit Property

ErrorHandler:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The theme goes to every themed child, including the breadcrumb button, the
    ''' progress bar and the tiles, before ApplyTheme recolors this control's own labels.
    ''' </summary>
    Public WriteOnly Overloads Property Theme() As CTheme
        Set(ByVal value As CTheme)
            On Error GoTo ErrorHandler
            mobjTheme = value

            ccInfoButtonStatus.Theme = mobjTheme
            ccButtonRunningBreadCrumb.Theme = mobjTheme
            CcInfoButtonAddBot.Theme = mobjTheme
            ccInfoButtonEditJob.Theme = mobjTheme
            ccProgressBar1.Theme = mobjTheme

            Dim intTop As Integer


            'call subviews
            With UcBotTiles1
                .Theme = mobjTheme
            End With

            ApplyTheme()

            On Error GoTo 0
            Exit Property

ErrorHandler:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Recolors the control from the theme: the background, the left panel, every info label, the
    ''' progress bar's parent backcolor, the source icon, and the light or dark add and edit icons.
    ''' With no theme it only sets a fixed background. It also runs whenever the theme raises
    ''' ThemeChanged.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler
        If Not mobjTheme Is Nothing Then
            Me.BackColor = mobjTheme.PrimaryHeaderBackcolor

            pnlLeftPanel.BackColor = mobjTheme.TextboxBackcolor_Enabled


            lblTypeLabel.ForeColor = mobjTheme.MenuForecolor
            lblTypeValue.ForeColor = mobjTheme.MenuForecolor

            lblSourceLabel.ForeColor = mobjTheme.MenuForecolor
            lblSourceValue.ForeColor = mobjTheme.MenuForecolor

            ' The source icon has dark and light variants, so it is reloaded whenever the theme is
            ' applied.
            SetSourceIcon()

            lblBotsLabel.ForeColor = mobjTheme.MenuForecolor
            lblBotsValue.ForeColor = mobjTheme.MenuForecolor

            lblProgressLabel.ForeColor = mobjTheme.MenuForecolor

            ' The progress bar is given the form backcolor instead of taking the panel's color.
            ccProgressBar1.OverrideParentBackcolor(True, mobjTheme.FormBackcolor)

            lblProgressValue.ForeColor = mobjTheme.MenuForecolor


            lblEstimateLabel.ForeColor = mobjTheme.MenuForecolor
            lblEstimateValue.ForeColor = mobjTheme.MenuForecolor

            lblDurationLabel.ForeColor = mobjTheme.MenuForecolor
            lblDurationValue.ForeColor = mobjTheme.MenuForecolor

            lblStartedLabel.ForeColor = mobjTheme.MenuForecolor
            lblStartedValue.ForeColor = mobjTheme.MenuForecolor

            lblQueuedLabel.ForeColor = mobjTheme.MenuForecolor
            lblQueuedValue.ForeColor = mobjTheme.MenuForecolor

            ' Dark themes get the LIGHT icon variants so the icons stay visible against the dark
            ' background.
            If mobjTheme.IsThemeDark Then
                CcInfoButtonAddBot.IconKey = "ADD_LIGHT"

            Else
                CcInfoButtonAddBot.IconKey = "ADD_DARK"
            End If

            If mobjTheme.IsThemeDark Then
                ccInfoButtonEditJob.IconKey = "EDIT_LIGHT"
            Else

                ccInfoButtonEditJob.IconKey = "EDIT_DARK"
            End If
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Picks the source icon and caption from the item's SourceType. Manual start, trigger,
    ''' schedule and code each have a key pair, and any other value falls back to the running icon
    ''' and text. The _LIGHT key is used on dark themes. The method needs a theme, an image list and
    ''' a session, and does nothing when there is no item.
    ''' </summary>
    Private Sub SetSourceIcon()
        On Error GoTo ErrorHandler
        If mobjQueueItem Is Nothing Then Exit Sub

        Select Case mobjQueueItem.SourceType
            Case genmMgrSourceType.ManualStart
                If mobjTheme.IsThemeDark Then
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("USER_LIGHT")
                Else
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("USER_DARK")
                End If
                lblSourceValue.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_MANUAL")


            Case genmMgrSourceType.Trigger
                If mobjTheme.IsThemeDark Then
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("TRIGGERS_LIGHT")
                Else
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("TRIGGERS_DARK")
                End If
                lblSourceValue.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_TRIGGER")

            Case genmMgrSourceType.Schedule
                If mobjTheme.IsThemeDark Then
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("SCHEDULE_LIGHT")
                Else
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("SCHEDULE_DARK")
                End If
                lblSourceValue.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_SCHEDULE")

            Case genmMgrSourceType.Code
                If mobjTheme.IsThemeDark Then
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("CODE_LIGHT")
                Else
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("CODE_DARK")
                End If
                lblSourceValue.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_CODE")

            Case Else
                If mobjTheme.IsThemeDark Then
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("RUNNING_LIGHT")
                Else
                    pnlSourceIcon.BackgroundImage = mobjMainImageList.Images.Item("RUNNING_DARK")
                End If
                lblSourceValue.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_RUNNING")

        End Select
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Fills the left panel from the current item: the status button's look by run state, the
    ''' localized labels, type, source, bot counts, progress, estimate, duration and dates.
    ''' blnRefreshBotTiles is True only from the QueueItem setter; the timer passes False so the
    ''' tiles are not reset on every tick.
    ''' </summary>
    Private Sub SetQueueItemInfo(ByVal blnRefreshBotTiles As Boolean)
        On Error GoTo ErrorHandler
        With ccInfoButtonStatus

            ' Each run state sets the text, alignment, button type, icon and the theme color the
            ' button uses. The progress bar later copies the resulting back color.
            Select Case mobjQueueItem.QueueItemRunState
                Case genmMgrQueueItemRunState.Starting
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_STARTING")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.Color
                    .IconKey = ""
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorDown
                Case genmMgrQueueItemRunState.Running
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_RUNNING")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Left
                    .ButtonType = ccInfoButton.genmButtonType.ColorAndImage
                    .IconKey = "RUNBAR_STOP"
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorDown
                Case genmMgrQueueItemRunState.Paused
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_PAUSED")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Left
                    .ButtonType = ccInfoButton.genmButtonType.ColorAndImage
                    .IconKey = "RUNBAR_PLAY"
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.ForecolorHovered
                Case genmMgrQueueItemRunState.Stopped ' stopped or just ready to run/except cancelled
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_STOPPED")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.ColorAndImage
                    .IconKey = "RUNBAR_PLAY"
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.ForecolorDown
                Case genmMgrQueueItemRunState.Complete
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_COMPLETE")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.Color
                    .IconKey = ""
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorDown
                Case genmMgrQueueItemRunState.Cancelled
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_CANCELLED")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.Color
                    .IconKey = ""
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.ForecolorDown

                ' Publish is shown exactly like Stopped, with the same text, play icon and color.
                Case genmMgrQueueItemRunState.Publish
                    .Text = mobjSession.Lang("GRID_INFOBUTTON_STOPPED")
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.ColorAndImage
                    .IconKey = "RUNBAR_PLAY"
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.ForecolorDown
                Case Else
                    ' Unrecognised states show a fixed caption that is not looked up in the
                    ' language table.
                    .Text = "Unknown"
                    .TextAlignment = ccInfoButton.genmButtonTextAlignment.Center
                    .ButtonType = ccInfoButton.genmButtonType.Color
                    .IconKey = ""
                    .IconAlignment = ccInfoButton.genmButtonIconAlignment.Center
                    .ColorProperty = ccInfoButton.genmButtonColorProperty.BackcolorLabel
            End Select

        End With


        ' Labels are read from the session's language table on every call, including each timer
        ' tick.
        lblTypeLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_TYPE_TEXT") & ":"
        lblSourceLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_SOURCE_TEXT") & ":"
        lblBotsLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_BOTS_TEXT") & ":"
        lblProgressLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_PROGRESS_TEXT") & ":"

        ' Matches the bar's fill to the status button's back color, which the run-state branch
        ' above has just set.
        ccProgressBar1.ValueBarColor = ccInfoButtonStatus.BackColor

        lblEstimateLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_ESTIMATE_TEXT") & ":"
        lblDurationLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_DURATION_TEXT") & ":"
        lblStartedLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_STARTED_TEXT") & ":"
        lblQueuedLabel.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_QUEUED_TEXT") & ":"

        CcInfoButtonAddBot.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_ADDBOT_TEXT")
        ccInfoButtonEditJob.Text = mobjSession.Lang("UC_QUEUEITEMVIEW_EDITJOB_TEXT")

        ' Shows the enum name of the job type, not a localized string.
        lblTypeValue.Text = mobjQueueItem.JobType.ToString

        ' Source Icon
        SetSourceIcon()

        ' Bots
        lblBotsValue.Text = CStr(mobjQueueItem.BotIDs.Count) & " / " & CStr(mobjQueueItem.Bots.Count)


        ' Progress Bar
        If mobjQueueItem.JobType = genmMgrJobType.Routine Then
            ' Routine jobs report a percent through GetProgress, which is called twice: once for
            ' the text and once for the bar.
            lblProgressValue.Text = mobjQueueItem.GetProgress().ToString & "%"
            ccProgressBar1.Value = mobjQueueItem.GetProgress()

        ElseIf mobjQueueItem.JobType = genmMgrJobType.Process Then
            ' Process jobs show only two values, 100% once Complete and 0% otherwise. Other job
            ' types keep the previous text and bar value.
            If mobjQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Complete Then

                lblProgressValue.Text = "100%"
                ccProgressBar1.Value = 100
            Else
                ' No progress measure for a running process
                lblProgressValue.Text = "0%"
                ccProgressBar1.Value = 0
            End If
        End If
        ' The bar is made visible on each refresh, and the percent label is then pinned 5 pixels
        ' to its right, at x = 205.
        ccProgressBar1.Visible = True

        ' Position the value
        lblProgressValue.Left = ccProgressBar1.Right + 5

        ' Estimate
        lblEstimateValue.Text = mobjQueueItem.GetEstimate(True)

        ' Duration
        ' Check completed date - if set, get diff between that and started date
        Dim eval = mobjQueueItem.CompletedDate
        ' CompletedDate holds text. When it equals DateTime.MinValue as text the item is still
        ' running, so the duration runs from StartDate to now; otherwise it runs from StartDate to
        ' CompletedDate. For example, a span of 2 hours, 3 minutes and 10 seconds renders as '2
        ' hrs 3 mins '.
        Select Case eval
            Case DateTime.MinValue.ToString
                lblDurationValue.Text = ReformatDuration((DateAndTime.Now - CDate(mobjQueueItem.StartDate)).ToString)
            Case Else
                lblDurationValue.Text = ReformatDuration((CDate(mobjQueueItem.CompletedDate) - CDate(mobjQueueItem.StartDate)).ToString)
        End Select


        ' Started
        lblStartedValue.Text = ReformatDate(mobjQueueItem.StartDate)


        ' Queued
        lblQueuedValue.Text = ReformatDate(mobjQueueItem.CreateDate)
        If blnRefreshBotTiles = True Then
            ' resort bot tiles based on start date? maybe also running status

            UcBotTiles1.BotTileSize = genmBotTileSize.Small
            ' Tiles are reset to the small size and refreshed only when the caller asks for it.
            UcBotTiles1.RefreshBotTiles()
        End If
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Shortens a month/day/year time AM-PM string. Leading zeros are trimmed from the month, day
    ''' and hour, only the last two year digits are kept, seconds are dropped, and the AM/PM marker
    ''' is lowercased and appended with no space. For example, month '03', day '07', time '09:05:00'
    ''' and 'PM' give '3/7/', the year's last two digits, then ' 9:05pm'.
    ''' </summary>
    Public Function ReformatDate(strDate As String) As String
        On Error GoTo ErrorHandler
        Dim charsToTrim As Char() = "0".ToCharArray()
        Dim arrstrParts As String()
        Dim arrstrTimeParts As String()
        Dim arrstrDateParts As String()
        Dim strResult As String = ""
        ' Splits the input into date, time and the AM/PM marker; the code indexes all three parts.
        arrstrParts = Split(strDate, " ")
        arrstrDateParts = Split(arrstrParts(0), "/")
        ' The time parts are hour, minute and second; only the hour and the minute are used.
        arrstrTimeParts = Split(arrstrParts(1), ":")
        ' Month
        strResult = arrstrDateParts(0).TrimStart(charsToTrim) & "/" ' MM/MM/YY
        ' Day
        strResult = strResult & arrstrDateParts(1).TrimStart(charsToTrim) & "/" ' MM/DD/YY
        ' Year
        strResult = strResult & arrstrDateParts(2).Substring(2) & " " '  MM/DD/YY (short version of year)
        ' Hour
        strResult = strResult & arrstrTimeParts(0).TrimStart(charsToTrim) & ":" '  MM/DD/YY HH:
        ' Minutes
        strResult = strResult & arrstrTimeParts(1) & arrstrParts(2).ToLower() ' MM/DD/YY HH:MM A or P M

        ' If a step failed, Resume Next skipped it, and the partly built string is returned.
        ReformatDate = strResult
        On Error GoTo 0
        Exit Function

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Turns TimeSpan text of the form [d.]hh:mm:ss[.fraction] into words such as '1 day 2 hrs 3
    ''' mins ', dropping seconds and any zero unit. Spans under a minute return the localized
    ''' less-than-one-minute text. Each unit that is shown adds a trailing space, so the result ends
    ''' with one.
    ''' </summary>
    Public Function ReformatDuration(strDuration As String) As String
        Dim arrstrParts As String()
        Dim strResult As String = String.Empty
        Dim intCounter As Integer = 0
        On Error GoTo ErrorHandler

        Dim charsToTrim As Char() = "0".ToCharArray()
        ReformatDuration = ""
        arrstrParts = Split(strDuration, ":")
        ' Split a leading day part (d.hh) into its own entry
        If arrstrParts.Length = 3 AndAlso arrstrParts(0).Contains(".") Then
            ' A day part turns three parts into four: '1.02:03:04.5' becomes '1', '02', '03' and
            ' '04.5'.
            arrstrParts = Split(arrstrParts(0).Replace(".", ":") & ":" & arrstrParts(1) & ":" & arrstrParts(2), ":")
        End If

        ' These checks look only at the part counts and the leading parts. A span with days but
        ' zero hours and minutes, such as '1.00:00:30', has four parts after the split and yields
        ' '1 day '.
        If arrstrParts.Length < 2 Then ' less than 1 minute

            ReformatDuration = mobjSession.Lang("UC_QUEUEITEMVIEW_LESSTHAN_ONE_MIN")
            Exit Function
        ElseIf arrstrParts.Length = 2 AndAlso arrstrParts(0) = "00" Then
            ReformatDuration = mobjSession.Lang("UC_QUEUEITEMVIEW_LESSTHAN_ONE_MIN")
            Exit Function
        ElseIf arrstrParts.Length = 3 AndAlso (arrstrParts(0) = "00" AndAlso arrstrParts(1) = "00") Then
            ReformatDuration = mobjSession.Lang("UC_QUEUEITEMVIEW_LESSTHAN_ONE_MIN")
            Exit Function
        End If

        ' Walks from the last part back. Counter 1 is seconds and is skipped, 2 is minutes, 3 is
        ' hours and 4 is days, and each word is prepended so the largest unit ends up first. For
        ' '1:02:03:04.5' this builds '3 mins ', then '2 hrs 3 mins ', then '1 day 2 hrs 3 mins '.
        For i As Integer = arrstrParts.GetUpperBound(0) To 0 Step -1

            intCounter = intCounter + 1
            If intCounter = 2 Then
                ' Zero units are left out, and a value of exactly 1 takes the singular word.
                ' Leading zeros are trimmed before conversion, so '05' gives '5 mins '.
                If CInt(arrstrParts(i)) > 0 Then
                    If CInt(arrstrParts(i)) > 1 Then

                        strResult = CInt(arrstrParts(i).TrimStart(charsToTrim)) & " mins " & strResult
                    Else
                        strResult = CInt(arrstrParts(i).TrimStart(charsToTrim)) & " min " & strResult
                    End If
                End If
            End If
            If intCounter = 3 Then
                If CInt(arrstrParts(i)) > 0 Then
                    If CInt(arrstrParts(i)) > 1 Then
                        strResult = CInt(arrstrParts(i).TrimStart(charsToTrim)) & " hrs " & strResult
                    Else
                        strResult = CInt(arrstrParts(i).TrimStart(charsToTrim)) & " hr " & strResult
                    End If
                End If
            End If
            If intCounter = 4 Then
                If CInt(arrstrParts(i)) > 0 Then
                    If CInt(arrstrParts(i)) > 1 Then
                        ' Days are not zero-trimmed before conversion; CInt drops any leading
                        ' zeros anyway.
                        strResult = CInt(arrstrParts(i)) & " days " & strResult
                    Else
                        strResult = CInt(arrstrParts(i)) & " day " & strResult
                    End If
                End If
            End If

        Next

        ReformatDuration = strResult
        On Error GoTo 0
        Exit Function

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Method form of the QueueItem setter, with its own error logging.
    ''' </summary>
    Public Sub SetQueueItem(ByVal objQueueItem As CQueueItem)
        On Error GoTo ErrorHandler
        QueueItem = objQueueItem
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Raised when a mouse press lands inside the breadcrumb's running-button hotspot.
    ''' </summary>
    Public Event RunningButtonClicked()

    ''' <summary>
    ''' Each hotspot is checked separately, so a point inside several of them triggers each one.
    ''' Presses are ignored while the control is disabled, and the control repaints afterwards so
    ''' hover and tile-size changes show.
    ''' </summary>
    Private Sub ucQueueItemView_FTMgr_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If mrectRunningButtonHotSpot.Contains(e.Location) Then
            ' Trigger clicked event
            RaiseEvent RunningButtonClicked()
        End If

        If mrectGridViewHotspot.Contains(e.Location) Then
            ' Change botview to small
            UcBotTiles1.BotTileSize = genmBotTileSize.Small
        End If

        If mrectLargeBotTileHotspot.Contains(e.Location) Then
            ' Change botview to large
            UcBotTiles1.BotTileSize = genmBotTileSize.Large
        End If

        If mrectSmallBotTileHotspot.Contains(e.Location) Then
            ' Change botview to small
            UcBotTiles1.BotTileSize = genmBotTileSize.Small
        End If

        Me.Invalidate()
        On Error GoTo 0
        Exit Sub

ErrorHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears all hover flags and repaints so no highlight remains after the pointer leaves.
    ''' </summary>
    Private Sub ucQueueItemView_FTMgr_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        On Error GoTo ErrorHandler
        ' Erase highlights if wasn't moved within the control
        mblnRunningButtonHovered = False
        mblnGridViewHovered = False
        mblnLargeBotViewHovered = False
        mblnSmallBotViewHovered = False
        Me.Invalidate()
        On Error GoTo 0
        Exit Sub

ErrorHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets all hover flags and the cursor, then marks only the first hotspot the point falls in,
    ''' checked in the order running, grid, large, small. Repainting on every move keeps the
    ''' running-button highlight current.
    ''' </summary>
    Private Sub ucQueueItemView_FTMgr_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        mblnRunningButtonHovered = False
        mblnGridViewHovered = False
        mblnLargeBotViewHovered = False
        mblnSmallBotViewHovered = False
        Me.Cursor = Cursors.Default

        If mrectRunningButtonHotSpot.Contains(e.Location) Then
            Me.Cursor = Cursors.Hand
            mblnRunningButtonHovered = True
        ElseIf mrectGridViewHotspot.Contains(e.Location) Then
            Me.Cursor = Cursors.Hand
            mblnGridViewHovered = True
        ElseIf mrectLargeBotTileHotspot.Contains(e.Location) Then
            Me.Cursor = Cursors.Hand
            mblnLargeBotViewHovered = True
        ElseIf mrectSmallBotTileHotspot.Contains(e.Location) Then
            Me.Cursor = Cursors.Hand
            mblnSmallBotViewHovered = True
        Else
            Me.Cursor = Cursors.Default
        End If

        Me.Invalidate()
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If

        Resume Next
    End Sub

    ''' <summary>
    ''' The one-second timer starts when the control loads; each tick calls SetQueueItemInfo(False)
    ''' while the control is visible.
    ''' </summary>
    Private Sub ucQueueItemView_FTMgr_Load(sender As Object, e As EventArgs) Handles Me.Load
        mobjTimer = New Timer
        mobjTimer.Interval = 1000
        mobjTimer.Enabled = True
        mobjTimer.Start()
    End Sub
    ''' <summary>
    ''' Reapplies colors and icons when the current theme raises ThemeChanged, then repaints the
    ''' custom header.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo ErrorHandler
        ApplyTheme()
        Me.Invalidate()
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub


    ''' <summary>
    ''' Passes the tile view's context-menu request straight through to this control's own
    ''' ShowBotTileContextMenu event, with the same tile and point.
    ''' </summary>
    Private Sub ucBotTiles1_showContextMenu(objBotTile As ccBotTile, objPoint As Point) Handles UcBotTiles1.ShowBotTileContextMenu
        ' fire event

        ' parent Listview or other mgr header will handle this


        On Error GoTo ErrorHandler
        RaiseEvent ShowBotTileContextMenu(objBotTile, objPoint)
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Relayed from the tile view, carrying the tile and the point it supplied.
    ''' </summary>
    Public Event ShowBotTileContextMenu(objBotTile As ccBotTile, objPoint As Point)


    ''' <summary>
    ''' e.Location is in the status button's coordinates, so the check passes only for the 43x43
    ''' square at its right end, x 205 to 247. The event carries the item and the button so the
    ''' parent can act on the state shown.
    ''' </summary>
    Private Sub ccInfoButtonStatus_MouseDown(sender As Object, e As MouseEventArgs) Handles ccInfoButtonStatus.MouseDown
        Dim objInfoButton As ccInfoButton = New ccInfoButton
        On Error GoTo ErrorHandler
        objInfoButton = CType(sender, ccInfoButton)
        If mrectInfoButtonStatus.Contains(e.Location) Then
            ' parent handles setting job status, scheduling / canceling 
            RaiseEvent QueueItemStatusChanged(mobjQueueItem, objInfoButton)

        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Fires on MouseDown, not Click. The rectangle spans the whole button, so any press on it
    ''' raises QueueItemAddBot.
    ''' </summary>
    Private Sub CcInfoButtonAddBot_Click(sender As Object, e As MouseEventArgs) Handles CcInfoButtonAddBot.MouseDown
        Dim objInfoButton As ccInfoButton = New ccInfoButton
        On Error GoTo ErrorHandler
        objInfoButton = CType(sender, ccInfoButton)
        If mrectInfoButtonAddBot.Contains(e.Location) Then
            ' parent handles adding bot to list for running??
            RaiseEvent QueueItemAddBot(mobjQueueItem, objInfoButton)
        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Also fires on MouseDown and tests the add-bot rectangle. Both buttons are 248x43, so that
    ''' rectangle covers the whole edit-job button.
    ''' </summary>
    Private Sub CcInfoButtonEditJob_Click(sender As Object, e As MouseEventArgs) Handles ccInfoButtonEditJob.MouseDown
        Dim objInfoButton As ccInfoButton = New ccInfoButton
        On Error GoTo ErrorHandler

        objInfoButton = CType(sender, ccInfoButton)
        If mrectInfoButtonAddBot.Contains(e.Location) Then

            RaiseEvent QueueItemEditJob(mobjQueueItem, objInfoButton)
        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows a hand cursor while the pointer is over the add-bot button; the MouseLeave handler
    ''' below restores the default.
    ''' </summary>
    Private Sub CcInfoButtonAddBot_MouseEnter(sender As Object, e As EventArgs) Handles CcInfoButtonAddBot.MouseEnter
        On Error GoTo ErrorHandler
        Me.Cursor = Cursors.Hand
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub CcInfoButtonAddBot_MouseLeave(sender As Object, e As EventArgs) Handles CcInfoButtonAddBot.MouseLeave
        On Error GoTo ErrorHandler
        Me.Cursor = Cursors.Default
        On Error GoTo 0
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Refreshes the labels, status and progress every second without rebuilding the tiles, and is
    ''' skipped while the control is hidden.
    ''' </summary>
    Private Sub mobjTimer_Tick(sender As Object, e As EventArgs) Handles mobjTimer.Tick
        ' update the bot/queue info here instead of by parent?
        If Me.Visible Then
            SetQueueItemInfo(False)
        End If
    End Sub

    ' For Queue Item Property Sheet
    Public Event QueueItemStatusChanged(objQueueItem As CQueueItem, objInfoButton As ccInfoButton)

    ''' <summary>
    ''' Raised when the add-bot button is pressed, with the current item and the pressed button.
    ''' </summary>
    Public Event QueueItemAddBot(objQueueItem As CQueueItem, objInfoButton As ccInfoButton)

    ''' <summary>
    ''' Raised when the edit-job button is pressed, with the current item and the pressed button.
    ''' </summary>
    Public Event QueueItemEditJob(objQueueItem As CQueueItem, objInfoButton As ccInfoButton)
End Class
